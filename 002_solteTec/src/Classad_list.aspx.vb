' Admin ad list. Page_Load first runs DelAll or Audit when action is "del" or "audit", then lists
' ads whose shouye is 0 or 1, filtered by keyword or type, paged by SiteListnum, with all types in
' Rs_Lei. Both actions read a comma-separated adid value.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Admin_Classad_list : Inherits AdminPurviewPage
	Protected Rs, Rs_Lei As ADODB.Recordset
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Classad"
		End Get
	End Property
	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Request("action") = "del" Then
			DelAll()
		ElseIf Request("action") = "audit" Then
			Audit()
		End If
		Dim keyword = Request.Form("keyword"), sql
		' Unlike the other list pages, this uses the IsNull test rather than a comparison with "".
		If IsNull(keyword) = False Then
			sql = "select * from Asean_classad where ( title like '%" & Replace(keyword, "'", "''") & "%' or text like '%" & Replace(keyword, "'", "''") & "%' ) and  (shouye=1 or shouye=0) order by adid desc"
		Else
			If IsNull(Request("type")) Then
				sql = "select * from Asean_classad where  shouye=1 or shouye=0 order by adid desc"
			Else
				' The shouye test is parenthesized so the type filter applies to both values.
				sql = "select * from Asean_classad where type='" & Replace(Request("type"), "'", "''") & "' and (shouye=1 or shouye=0) order by adid desc"
			End If
		End If
		Rs = Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		Rs.PageSize = SiteListnum
		If Not Rs.EOF Then Rs.AbsolutePage = IsNull(Request("page"), 1)
		Rs_Lei = Execute("select * from Asean_classadtype", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	End Sub
	Sub DelAll()
		Dim IDlist() As String, IdNum As String, ID As String, sql
		ID = IsNull(Request("adid"), "").Trim
		Dim n
		' Leading and trailing commas are stripped, so ",3,5," becomes "3,5".
		n = ID.Trim(",")
		If IsNull(n) Then Exit Sub
		IDlist = Split(n, ",")
		For Each IdNum In IDlist
			' Each id runs through Val, so "7x" gives 7 and "" gives 0. Each id gets its own
			' delete, and the raw IdNum is passed to MakeHtml to remove that detail page.
			sql = "delete from Asean_classad where adid=" & Val(IdNum)
			Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
			MakeHtml.DeleteHtmlPage("Classad", "detail", IdNum, Nothing)
		Next
		ShowAlertMessage("删除成功！")
	End Sub
	Sub Audit()
		Dim ID As String, strUpdate, n
		ID = IsNull(Request("adid"), "").Trim
		n = ID.Trim(",")
		If IsNull(n) Then Exit Sub
		Dim idParts() As String = Split(n, ",")
		For k As Integer = 0 To idParts.Length - 1
			' Each part is normalized through Val, so "3,abc" becomes "3,0" and the IN list holds
			' only numbers.
			idParts(k) = CStr(Val(idParts(k)))
		Next
		' Unlike DelAll, a single statement sets mark=1 for every listed id.
		strUpdate = "update Asean_classad set mark=1 where adid in (" & Join(idParts, ",") & ")"
		Execute(strUpdate, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		ShowAlertMessage("审核成功！")
	End Sub
	Protected Sub Page_Loaded()
		Rs.Close() : Rs = Nothing
		Rs_Lei.Close() : Rs_Lei = Nothing
		DBMS.Close()
	End Sub
End Class
