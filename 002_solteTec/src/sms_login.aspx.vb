Imports solteTec.DBMS
Imports solteTec.AppFun
Imports solteTec.AppEnum
Imports solteTec.AppConst
Public Class SMS_login
    Inherits solteTec.SafePage '此页面停用攻击检测

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim Action

        ' The login path runs only when the posted field send equals login; any other request just
        ' renders the page.
        Action = Request.Form("send")

        If Action = "login" Then
            ' Response.Redirect with one argument ends the response, so an outer submission never
            ' reaches login.
            If CheckFromOuter() Then
                Response.Redirect("../Include/error.aspx?err=禁止从外部提交数据！|")
            End If
        End If
        If Action = "login" Then
            Response.Write(login())
        End If
    End Sub

    Function login() As Object
        login = ""   '消息

        Dim Checkcode
        Checkcode = Request.Form("Checkcode")
        ' The code is read and then removed before the comparison, so each captcha can be tried
        ' only once; a missing code compares equal to empty and fails.
        Dim savedCode As String = LCase(Session("GetCode"))
        Session.Remove("GetCode") '验证码只用一次
        '------------------验证码检验--------------------
        If savedCode = "" OrElse savedCode <> LCase(Trim(CStr(Checkcode))) Then
            login = LoginMessage("验证码不正确！")
            Exit Function
        Else
            '------用户身份区分-------
            Dim UserID, UserPWD, Rs, strGoUrl, ForGet
            UserID = Request.Form("Userid")
            ' The password is trimmed, stripped of single quotes, then hashed with the user id, so
            ' the stored M_Password must have been made the same way.
            UserPWD = MD5Encrypt(Replace(Trim(Request.Item("UserPWD")), "'", ""), CType(UserID, String))
            strGoUrl = Request.Form("url")
            ' The recordset is opened dynamic with optimistic locking because the same row is
            ' updated after the checks.
            Rs = DBMS.Execute("Select M_Userid,M_Password,M_ip,M_online,M_Power,M_Habitus,M_Name,M_SessionID from Asean_Member where M_Userid='" & Replace(CStr(UserID), "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            '-----------usre------------------
            If Rs.eof Then '表示失败
                login = LoginMessage("用户名不正确！")
                Rs.close()
                Rs = Nothing
                Exit Function
            Else
                '--------------密码正确二----------------
                If Rs("M_Password").Value <> UserPWD Then
                    login = LoginMessage("密码不正确！")
                    Rs.close()
                    Rs = Nothing
                    Exit Function
                Else
                    Dim Habitus
                    Habitus = Rs("M_Habitus").Value

                    ' Confirm_Ed falls through here and is handled after the login data is
                    ' written; Stop_User is refused; Finance_Ed, Common and 6 continue; any other
                    ' status gets the generic message.
                    If Habitus = what_Userhabitus.Confirm_Ed Then
                    ElseIf Habitus = what_Userhabitus.Stop_User Then '----------帐号被系统管理员停用----------
                        login = LoginMessage("您的帐号已被系统管理员停用！")
                        Rs.close()
                        Rs = Nothing
                        Exit Function
                    ElseIf Habitus = what_Userhabitus.Finance_Ed OrElse Habitus = what_Userhabitus.Common OrElse Habitus = 6 Then

                    Else
                        login = LoginMessage("用户名或密码有误。如果任何疑问，请拨打客服热线：" & SiteTel & "！")
                        Rs.close()
                        Rs = Nothing
                        Exit Function
                    End If

                    '----------写登陆的信息-------
                    Rs("M_ip").Value = Request.ServerVariables("REMOTE_ADDR")  '登录成功记录登陆者的IP
                    Rs("M_online").Value = 1                      '设置在线

                    Rs("M_SessionID").Value = Session.SessionID
                    Rs.update()
                    ' The cookies hold the login flag, the user id under two keys, and the
                    ' password hash.
                    Response.Cookies("MemberLogin")("Dallerio_login") = CType(True, String)
                    Response.Cookies("MemberLogin")("Dallerio_userid") = CType(Rs("M_Userid").Value, String)
                    Response.Cookies("MemberLogin")("sms_Userid") = CType(Rs("M_Userid").Value, String)
                    Response.Cookies("MemberLogin")("Dallerio_pass") = CType(Rs("M_Password").Value, String)

                    ForGet = Request.Form("ForGet")                 '------记录登陆者的信息
                    ' Only ForGet=Y keeps the user id in a separate cookie, which lasts 30 days.
                    If ForGet = "Y" Then
                        Response.Cookies("myUserid").Value = CType(UserID, String)
                        Response.Cookies("myUserid").Expires = DateTime.Now.AddDays(30) '30天记忆
                    End If
                    ' An unconfirmed account is already marked online and holds cookies when it is
                    ' sent to confirm.aspx; the message set here is never written, because
                    ' Redirect ends the response.
                    If Habitus = what_Userhabitus.Confirm_Ed Then             '------------判断判断有没有通过EMAIL通过验证------
                        login = LoginMessage("您的帐号还没有通过EMAIL验证，请登录您注册时填写的有效电子信箱进行确认！或是您直接联系我们！")
                        Rs.close()
                        Rs = Nothing
                        Response.Redirect("confirm.aspx")
                        Exit Function
                    End If


                    Rs.close() 'close rs
                    Rs = Nothing

                    ' The requested url is checked by LocalRedirectUrl, which gives main.aspx for
                    ' anything it rejects.
                    Response.Redirect(LocalRedirectUrl(CStr(IsNull(Request.Item("url"), "main.aspx")), "main.aspx"))
                    Exit Function
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the trimmed url only when it looks like a path on this site, and defaultUrl
    ''' otherwise.
    ''' </summary>
    Private Function LocalRedirectUrl(ByVal url As String, ByVal defaultUrl As String) As String
        If String.IsNullOrEmpty(url) Then Return defaultUrl
        Dim target As String = url.Trim()
        If target.Length = 0 Then Return defaultUrl
        ' Refuses //host and backslash forms that a browser may read as another host.
        If target.StartsWith("//") OrElse target.StartsWith("\") OrElse target.StartsWith("/\") Then Return defaultUrl
        Dim absolute As Uri = Nothing
        If Uri.TryCreate(target, UriKind.Absolute, absolute) Then Return defaultUrl
        ' A colon before the first slash and before any ?, as in mailto:a, marks a scheme and is
        ' refused; page.aspx?t=1:2 is kept because its colon comes after the ?.
        If target.IndexOf(":"c) >= 0 AndAlso (target.IndexOf("/"c) < 0 OrElse target.IndexOf(":"c) < target.IndexOf("/"c)) AndAlso (target.IndexOf("?"c) < 0 OrElse target.IndexOf(":"c) < target.IndexOf("?"c)) Then Return defaultUrl
        Return target
    End Function

    ''' <summary>
    ''' The red bold text is returned to Page_Load, which writes it into the response.
    ''' </summary>
    Protected Function LoginMessage(ByVal message) '------------登陆信息显示

        Return "<font color=""red""><strong>" & message & "</strong></font>"

    End Function

    Protected Sub Page_Loaded()
        Close()
    End Sub

End Class
