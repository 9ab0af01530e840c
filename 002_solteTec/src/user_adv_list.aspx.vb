''' <summary>
''' Lists the logged-in member's image ads, with their category name, and their keyword ads. It
''' first handles a delete of either kind when the action parameter asks for one.
''' </summary>
Public Class user_user_adv_list
Inherits MemberLoginPage

Protected photoRs, keyRs As ADODB.Recordset

Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
	' Each delete handler redirects at the end, so on a delete request the listing queries below
	' are not reached; the redirected request shows the updated list.
	Select Case Request("action")
		Case "dell"
			dell()
		Case "delll"
			delll()
	End Select
	photoRs = DBMS.Execute("select Asean_adlist.A_starttime,Asean_adlist.id,Asean_adlist.A_pic,Asean_adlist.A_endtime,Asean_adlist.A_jifen,Asean_adclass.S_sortname from Asean_adlist left join Asean_adclass on(Asean_adlist.A_sortid=Asean_adclass.id) where Asean_adlist.A_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' ", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	keyRs = DBMS.Execute("select * from Asean_keywordad where Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
End Sub
Sub dell()
	' A missing id becomes 0. The A_userid condition limits the delete to the cookie user's rows,
	' so another member's id deletes nothing.
	DBMS.ExecNonQuery("delete from Asean_adlist where id=" & Val(AppFun.IsNull(Request("id"), 0)) & " and A_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	Response.Redirect("user_adv_list.aspx")
End Sub
Sub delll()
	DBMS.ExecNonQuery("delete from Asean_keywordad where id=" & Val(AppFun.IsNull(Request("id"), 0)) & " and Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
	Response.Redirect("user_adv_list.aspx")
End Sub
''' <summary>
''' Closes the two recordsets opened in Page_Load, so it relies on Page_Load having assigned both.
''' </summary>
Protected Sub Page_Loaded()
	photoRs.Close()
	photoRs = Nothing
	keyRs.Close()
	keyRs = Nothing
	DBMS.Close()
End Sub


End Class
