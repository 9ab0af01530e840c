' Lists ads with hot=1. A posted keyword searches title and text, otherwise an optional type
' filter applies, and results are newest first by adid. The recordset is paged by SiteListnum, and
' Rs_Lei holds all ad types; Page_Loaded closes both recordsets and the connection.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Admin_Classad_hotad : Inherits AdminPurviewPage
	Protected Rs, Rs_Lei As ADODB.Recordset
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			PurviewLevel = "Classad"
		End Get
	End Property
	Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Unlike the paid and fixed lists, keyword is a local here and does not outlive Page_Load.
		Dim keyword = Request.Form("keyword"), type = Request("type"), sql, page
		If keyword <> "" Then
			sql = "select * from Asean_classad where ( title like '%" & Replace(keyword, "'", "''") & "%' or text like '%" & Replace(keyword, "'", "''") & "%' ) and hot=1 order by adid desc"
		Else
			If IsNull(type) Then
				sql = "select * from Asean_classad where hot=1 order by adid desc"
			Else
				sql = "select * from Asean_classad where type='" & Replace(type, "'", "''") & "' and hot=1 order by adid desc"
			End If
		End If
		Rs = Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		page = IsNull(Request("page"), 1)
		Rs.PageSize = SiteListnum
		' AbsolutePage is set only when rows exist, and page defaults to 1 when absent.
		If Not Rs.EOF Then Rs.AbsolutePage = page
		Rs_Lei = Execute("select * from Asean_classadtype", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	End Sub
	Protected Sub Page_Loaded()
		Rs.Close() : Rs = Nothing
		Rs_Lei.Close() : Rs_Lei = Nothing
		DBMS.Close()
	End Sub
End Class
