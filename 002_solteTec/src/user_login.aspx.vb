''' <summary>
''' Handles the member login form. When send equals "login" and CheckFromOuter returns false, login
''' checks a one-time captcha, looks up the member by user id, and compares M_Password with
''' MD5Encrypt of the password and user id. It accepts only certain account states, records the IP,
''' online flag and session id, writes the MemberLogin cookie, and then redirects. Failures only set
''' errmsg, formatted by LoginMessage, for the page to display. The base OnPreInit is skipped when
''' the submission is refused.
''' </summary>
Public Class user_login
    Inherits SafePage
    Protected Strsend, errmsg As String

    Protected Overrides Sub OnPreInit(ByVal e As System.EventArgs)
        Strsend = Request.Form("send")
        If Strsend = "login" Then
            If CheckFromOuter() Then
                ShowErrorMessage("禁止从外部提交数据！")
                Exit Sub
            Else
                Call login()
            End If
        End If
        MyBase.OnPreInit(e)
    End Sub

    '------------------------------用户登录开始-----------------------
    Sub login()
        Dim Userid, Password, rs, Url
        Dim Checkcode

        Checkcode = Request.Form("Checkcode")
        ' The code is removed from the session before the comparison, so each code is used once
        ' even on a failed attempt; a missing session code gives "" and always fails.
        Dim savedCode As String = LCase(Session("GetCode"))
        Session.Remove("GetCode") '验证码只用一次
        ' The comparison ignores case, so "AbC" matches "abc".
        If savedCode = "" OrElse savedCode <> LCase(Trim(Checkcode)) Then '判断输入的验证码是不是和系统生成的验证码一样
            errmsg = LoginMessage("验证码不正确！")
            Exit Sub
        End If

        Userid = Request.Form("Userid")
        ' Quotes are stripped and spaces trimmed before hashing, and the user id is passed to
        ' MD5Encrypt together with the password.
        Password = MD5Encrypt(Replace(Trim(Request("UserPWD")), "'", ""), Userid) '密码
        Url = Request.Form("url")
        ' An optimistic-lock dynamic cursor lets the same recordset save the login fields below.
        rs = Execute("Select M_Userid,M_Password,M_ip,M_online,M_Power,M_Habitus,M_Name,M_SessionID from Asean_Member where M_Userid='" & Replace(Userid, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.eof Then
            errmsg = LoginMessage("用户名不正确！")
            Exit Sub
        Else
            If rs("M_Password").Value <> Password Then
                errmsg = LoginMessage("密码不正确！")
                Exit Sub
            Else
                Dim M_Habitus
                M_Habitus = rs("M_Habitus").Value
                ' The empty branches accept states 0, 3, 11 and 6; any other value gets the
                ' generic message with the site telephone number.
                If M_Habitus = 0 Then
                ElseIf M_Habitus = 3 Then
                ElseIf M_Habitus = 11 Then
                ElseIf M_Habitus = 6 Then
                Else
                    errmsg = LoginMessage("用户名或密码有误。如果任何疑问，请拨打客服热线：" & SiteTel & "！")
                    Exit Sub
                End If
                ' Only REMOTE_ADDR is stored here, not the forwarded-for header.
                rs("M_ip").Value = Request.ServerVariables("REMOTE_ADDR") '用户的ip
                rs("M_online").Value = 1 '上线---
                rs("M_SessionID").Value = Me.Session.SessionID
                rs.update()
                ' The cookie stores the user id twice and the stored password hash.
                Response.Cookies("MemberLogin")("Dallerio_login") = True 'cookies.memberlogin.admin对象
                Response.Cookies("MemberLogin")("Dallerio_userid") = rs("M_Userid").Value 'cookies.memberlogin.username对象
                Response.Cookies("MemberLogin")("sms_Userid") = rs("M_Userid").Value 'cookies.memberlogin.username对象
                Response.Cookies("MemberLogin")("Dallerio_pass") = rs("M_Password").Value

                Dim ForGet
                ForGet = Request.Form("ForGet")
                ' ForGet=Y keeps the user id in a separate myUserid cookie for 30 days.
                If ForGet = "Y" Then
                    Response.Cookies("myUserid").Value = Userid
                    Response.Cookies("myUserid").Expires = System.DateTime.Now.AddDays(30)
                End If

                ' State 0 still gets the cookie but is redirected to confirm.aspx before the
                ' return URL is handled.
                If M_Habitus = 0 Then
                    errmsg = LoginMessage("您的帐号还没有通过EMAIL验证，请登录您注册时填写的有效电子信箱进行确认！或是您直接联系我们！")
                    Response.Redirect("confirm.aspx")
                End If
                If Url = "" Then '如果登录成功
                    ' When Parent is set, a script changes the parent window's location instead of
                    ' a server redirect.
                    If Not Parent Is Nothing Then
                        errmsg = "<script>parent.location.href=""User_system_index.aspx""</script>"
                    Else
                        Response.Redirect("User_system_index.aspx", True)
                    End If

                Else
                    ' Before going back to the posted URL, a script reloads the left frame of the
                    ' parent page.
                    Response.Write("<script>parent.SysTem.Left.src=""User_system_Left.aspx""</script>") '刷新左边的框架
                    Response.Redirect(Url) '用户返回到刚才浏览的页面
                End If
                rs.Close() : rs = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps the message text in red bold markup.
    ''' </summary>
    Protected Function LoginMessage(ByVal message)
        LoginMessage = "<font color=""red""><strong>" & message & "</strong></font>" '登录错误文字提示
    End Function

    Protected Sub Page_Loaded()
        Close()
    End Sub

End Class
