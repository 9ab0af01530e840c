' Lists companies, optionally filtered by the category code in the tj request value, and shows
' whether each one's static detail page has been generated. If the query string carries an id,
' those companies and the member data tied to their user ids are deleted before the list is
' queried, so removed rows do not show up. The page then fills rs with the current page of
' results. CheckHtml and GetCompanyUrl read from rs's current row, and Page_Loaded closes rs and
' the connection afterwards.
Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ADODB

Public Class Admin_Company_MakeHtml
	Inherits AdminPurviewPage
	''' <summary>
	''' rs holds the paged result, tj the raw category code and tjtype its display label; LngPage is
	''' not assigned here.
	''' </summary>
	Protected rs, LngPage, tjtype, tj
	Public Overrides ReadOnly Property PurviewLevel() As String
		Get
			Return "Company"
		End Get
	End Property
	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		tj = Request("tj")
		' Any tj value outside the listed codes leaves tjtype unset.
		If tj = "0" Then
			tjtype = "全部企业"
		ElseIf tj = "1" Then
			tjtype = "网站首页推荐企业"
		ElseIf tj = "2" Then
			tjtype = "人才频道推荐企业"
		ElseIf tj = "4" Then
			tjtype = "商机频道推荐企业"
		ElseIf tj = "5" Then
			tjtype = "产品频道推荐企业"
		ElseIf tj = "6" Then
			tjtype = "企业大全推荐企业"
		ElseIf tj = "7" Then
			tjtype = "热门推荐企业"
		End If
		Dim id
		id = Request.QueryString("id")
		' del runs before the select so that the list reflects the deletion.
		If Not IsNull(id) Then
			del()
		End If
		Dim sql
		sql = "select Asean_Company.id,Asean_Company.C_Name,Asean_Company.C_Userid,Asean_Company.C_tjunit,Asean_Company.C_unit,Asean_Company.C_ceo,"
		sql = sql & "Asean_Member.M_userid,Asean_Member.M_Habitus,Asean_Member.M_password from Asean_Company left join Asean_Member on (Asean_Company.C_Userid=Asean_Member.M_Userid)"
		' This is a substring match on C_unit. If tj is missing, tj & "" is empty and the pattern
		' becomes '%%', which matches every non-null C_unit.
		sql = sql & " where C_unit like '%" & Replace(tj & "", "'", "''") & "%'"
		sql = sql & " order by Asean_Member.M_Habitus desc, Asean_Company.id desc"
		' Requests one page of AppConst.SiteListnum rows. The page number defaults to 1 when page
		' is absent, and Asean_Company.id is given as the key column.
		rs = SqlRecordset.Get(sql, AppConst.SiteListnum, IsNull(Request("page"), 1), "Asean_Company.id")
	End Sub
	''' <summary>
	''' Builds the generate link for rs's current row; the link shows in red when the detail file
	''' under company/ does not exist yet.
	''' </summary>
	Protected Function CheckHtml()
		Dim id As Integer, filename As String
		id = rs("id").value
		filename = MakeHtml.GetDetailHtml(id, Nothing)
		filename = System.IO.Path.Combine(AppConst.SiteRootPath, "company/" & filename)
		If System.IO.File.Exists(filename) Then
			Return String.Format("<a href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}' title='重新生成该企业信息'>生成</a>", "company", id)
		Else
			Return String.Format("<a style='color:red' href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}' title='首次生成该企业信息'>生成</a>", "company", id)
		End If
	End Function
	Public Function GetCompanyUrl()
		Return AppFun.GetCompanyUrl(rs("M_Habitus").value, rs("id").value, rs("C_Userid").value)
	End Function
	''' <summary>
	''' Takes a comma-separated id list, e.g. "3,7", and handles company 3 and then company 7. A
	''' non-numeric entry makes CLng throw, which stops the loop after earlier entries are already
	''' deleted.
	''' </summary>
	Public Sub del()
		Dim id, uid, Arr, i
		id = Request.QueryString("id")
		Arr = Split(id, ",")
		For i = 0 To UBound(Arr)
			' The scalar result is used as the owner's user id; C_userid is the first column
			' selected.
			uid = DBMS.ExecScalar("select C_userid,ID from Asean_company where id=" & CLng(Arr(i)))
			' Single quotes are doubled so the value can sit inside the quoted literals below.
			uid = Replace(uid & "", "'", "''")
			id = Arr(i)
			DBMS.Execute("delete from Asean_company where id=" & CLng(id), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			' The company row is already gone at this point; when there is no user id, the member
			' tables are left untouched.
			If uid = "" Then Continue For
			DBMS.Execute("delete from Asean_Member where M_userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_jifeng where D_userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_info where I_userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_Productscn where P_userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_conews where userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_expo where userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_classad where username='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_bank where memberID='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_favorite where F_userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_feedback where name='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_honor where H_userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_works where uname='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_Notepad where Userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_OrderForm where UserName='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_otherpicture where P_Userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_sendmember where M_userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_worksbox where reid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
			DBMS.Execute("delete from Asean_xunjia where userid='" & uid & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
		Next
	End Sub
	''' <summary>
	''' Relies on rs having been set by Page_Load.
	''' </summary>
	Protected Sub Page_Loaded()
		rs.close()
		rs = Nothing
		DBMS.Close()
	End Sub

End Class
