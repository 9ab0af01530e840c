''' <summary>
''' Deletes the logged-in user's items in bulk. Page_Load chooses the action from the "send" request
''' value: 2 removes Asean_MemberMsg rows the user sent or received, 3 removes the user's
''' Asean_xunjia rows, and any other value does nothing. Both routines split the comma-separated
''' form field "id", pass each part through CLng, and delete one row per id. The reported total is
''' UBound + 1, which is the number of ids submitted rather than the number of rows actually
''' deleted.
''' </summary>
Public Class user_User_guest_action
    Inherits MemberLoginPage
	
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		Dim UserSendCl As Object = Request("send")
        Select Case UserSendCl
			Case 2
				DelMeSend()
			Case 3
				DelMsgSend()
			Case Else
		End Select
		Server.ScriptTimeout=5000
	End Sub
	
    Sub DelMeSend()
        Dim UserAry, i
        UserAry = Trim(Request.Form("id"))
        UserAry = Split(UserAry, ",")
		For i = 0 To UBound(UserAry)
				DBMS.ExecNonQuery("delete From Asean_MemberMsg Where id=" & CLng(UserAry(i)) & " And (M_AcknowledgmentUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "' Or M_SendUserid='" & Replace(AppConst.CookieUserID, "'", "''") & "')", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		Next
		AppFun.ShowAlertMessage("共删除了 " & UBound(UserAry) + 1 & " 条留言！")
    End Sub

	Sub DelMsgSend()
        Dim UserAry, i
        UserAry = Trim(Request.Form("id"))
        UserAry = Split(UserAry, ",")
		For i = 0 To UBound(UserAry)
				DBMS.ExecNonQuery("delete From Asean_xunjia Where id=" & CLng(UserAry(i)) & " And Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
		Next
		AppFun.ShowAlertMessage("共删除了 " & UBound(UserAry) + 1 & " 条留言！")
	End Sub
	
    Protected Sub Page_Loaded()
        DBMS.Close()       
    End Sub
	
End Class
