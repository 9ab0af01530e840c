Imports ADODB

Public Class user_user_Friend_add
    Inherits MemberLoginPage

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The F_userid request value is copied into the strurl cookie on every load, before any
        ' branching, so it is set even when nothing was posted.
        Response.Cookies("strurl").value=Trim(Request("F_userid"))
        ' Add runs only when the posted field send equals "isok". Any other load just renders the
        ' page.
        Select Case Request.Form("send")
            Case "isok"
                Add()
        End Select    
    End Sub

    ''' <summary>
    ''' Add makes three checks in order, and each one alerts and ends the response if it fails. The
    ''' target must not be the current user, must exist in Asean_Member, and must not already be
    ''' linked in Asean_MemberFriend. Only then does addfriend run.
    ''' </summary>
    Sub Add()
        Dim F_Userid,countfriend
        F_Userid = Request.Form("F_Userid")

        ' Both sides are lowercased, so entering "Bob" while logged in as "bob" is still refused.
        If LCase(F_Userid) = LCase(CookieUserID) Then
			Call ShowAlertMessage("不能添加自已！", "user_Friend_add.aspx", True)
           	Response.End()
        End If

        ' Single quotes are doubled before the value goes into the SQL literal, so O'Neil becomes
        ' O''Neil.
        countfriend = DBMS.ExecScalar("Select Count(id) From Asean_Member Where M_Userid='" & Replace(F_Userid, "'", "''") & "'")

        If countfriend <= 0 Then
			Call ShowAlertMessage("对不起！您输的 " & F_Userid & " 好友不存在，不能进行添加！", "user_Friend_add.aspx", True)
           	Response.End()
        End If		

        ' countfriend is reused here to hold the id of an existing pair, not a count. Any id above
        ' zero means the friendship is already recorded.
        countfriend = DBMS.ExecScalar("Select id From Asean_MemberFriend Where F_Myuserid='" & Replace(CookieUserID, "'", "''") & "' And F_Userid='" & Replace(F_Userid, "'", "''") & "'")

        If countfriend > 0 Then
			Call ShowAlertMessage("您已经添加了 " & F_Userid & " 用户！", "user_Friend_add.aspx", True)
           	Response.End()
        End If

        addfriend 

    End Sub

    ''' <summary>
    ''' No friend row is written here. Instead a msg row of msgtype 1 is inserted from the current
    ''' user to the target, carrying saytext, with ifread and ifknow set to 0. Then the user is sent
    ''' to the friend list.
    ''' </summary>
    Sub addfriend
        Dim sql,Rs         
        sql="select * from msg"
        Rs=Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        Rs.addnew
            Rs("sendnmb").Value=CookieUserID
            Rs("recvnmb").Value=Request.Form("F_Userid")
            Rs("message").Value=Request("saytext")
            Rs("ifread").Value=0
            Rs("ifknow").Value=0
            Rs("msgtype").Value=1
        Rs.update
        Rs.Close
        Rs=nothing

		Call ShowAlertMessage("验证信息发送成功，请等待对方的验证！", "user_Friend_List.aspx", True)
    End Sub

	''' <summary>
	''' Builds one HTML option per Asean_MemberFriendClass row, highest Id first, using Id as the
	''' value and C_Name as the text. It returns an empty string when the table has no rows.
	''' </summary>
	Protected Function GetMyClass()
		Dim Str:Str=""
		Dim Rs
		Rs=Execute("Select * from Asean_MemberFriendClass Order By Id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
		Do while Not Rs.Eof
			Str=Str & "<option value=""" & Rs("Id").Value & """>" & Rs("C_Name").Value & "</option>" & vbcrlf
		Rs.MoveNext
		Loop
		Rs.Close
		Rs=Nothing
		GetMyClass=Str
	End Function

	' 页面卸载
	Protected Sub Page_Loaded()
		' Releases the DBMS object used by ExecScalar above.
		Call DBMS.Close()
	End Sub
End Class
