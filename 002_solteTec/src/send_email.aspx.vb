Imports ADODB
Public Class Admin_Member_send_email
    Inherits AdminPurviewPage

    ''' <summary>
    ''' rs holds the stored mail template (body and title). eRs holds the mail server settings. Both
    ''' are opened on every request for the page to show, and Page_Loaded closes them.
    ''' </summary>
    Protected rs As Recordset, eRs As Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Member"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        rs = DBMS.Execute("select T_email,T_emailtitle from Asean_sysindexmb", 1, 1)
        eRs = DBMS.Execute("select C_emailserver,C_emailuser,C_emailpass from Asean_config", 1, 1)

        ' The action query value picks bulk sending or template saving. The server settings form
        ' is checked separately below, whatever the action.
        Select Case Request.QueryString("action")
            Case "sendmail"
                ColonySendmail()
            Case "savemailbody"
                SaveMailBody()
        End Select


        Select Case Request.Form("strsend")
            Case "isok"
                Modify_EmailServer()
        End Select
    End Sub

    Sub ColonySendmail()
        Dim mailtype = Request.Form("mailtype"), emails
        emails = Request.Form("emailto")    '接收邮件的地址
        emails = Split(emails, ",")

        For i As Integer = 0 To UBound(emails)
            Dim email = "", title = "", bodymail = ""
            email = Trim(emails(i))
            title = Request.Form("title")   '接收标题
            bodymail = Request.Form("bodymail") '接收邮件体
            ' Every recipient gets the same posted title and body.
            AppFun.SendMail(email, title, bodymail)
        Next

        AppFun.ShowAlertMessage("邮件群发成功！", "Member_send_email.aspx", True)
    End Sub

    Sub SaveMailBody()
        ' With no where clause, every row of Asean_sysindexmb gets this body and title. Single
        ' quotes are doubled in both values.
        DBMS.Execute("update Asean_sysindexmb set T_email='" & Replace(Request.Form("bodymail"), "'", "''") & "',T_emailtitle='" & Replace(Request.Form("title"), "'", "''") & "'", 1, 1)
        AppFun.ShowAlertMessage("邮件模板修改成功！", "Member_send_email.aspx", True)
    End Sub

    Sub Modify_EmailServer()
        ' The values are saved in AppConst first, then in Asean_config below, so both places hold
        ' the same server, user and password.
        AppConst.SetValue("SiteEmailServer", Request.Form("C_emailserver"), True)
        AppConst.SetValue("SiteEmailUser", Request.Form("C_emailuser"), True)
        AppConst.SetValue("SiteEmailPass", Request.Form("C_emailpass"), True)

        DBMS.Execute("update Asean_config set C_emailserver='" & Replace(Request.Form("C_emailserver"), "'", "''") & "',C_emailuser='" & Replace(Request.Form("C_emailuser"), "'", "''") & "',C_emailpass='" & Replace(Request.Form("C_emailpass"), "'", "''") & "'", 1, 1)
        AppFun.ShowAlertMessage("邮件服务器修改成功！", "Member_send_email.aspx", True)
    End Sub

    ''' <summary>
    ''' Both recordsets are closed before the shared connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        eRs.Close()
        eRs = Nothing
        DBMS.Close()
    End Sub

End Class
