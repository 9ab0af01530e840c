Imports System.Web
Public Class Admin_Admin_check
    Inherits BasePage
    ''' <summary>
    ''' The "send" value picks login or logout; any other value does nothing.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Select Case HttpContext.Current.Request("send")
            Case "login"
                CheckLogin()
            Case "logout"
                Logout()
        End Select
    End Sub

    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LoadComplete
        DBMS.Close()
    End Sub

    Sub CheckLogin()
        Dim A_userid, A_pass, lngsafetynumber
        Dim RsAdmin As ADODB.Recordset
        A_userid = Request.Form("A_userid")
        ' The password is hashed with the user id as the second input, matching the form stored in
        ' M_Password.
        A_pass = AppFun.MD5Encrypt(Request.Form("A_pass"), A_userid)
        lngsafetynumber = LCase(Request.Form("lngsafetynumber"))
        Dim savedCode As String = LCase(Session("GetCode"))
        ' The code is removed before the comparison, so each generated code works for one attempt
        ' only, and a missing code always fails.
        Session.Remove("GetCode")
        If savedCode = "" OrElse savedCode <> lngsafetynumber Then
            AppFun.ShowErrorMessage("安全码不正确！|")
            Exit Sub
        End If

        ' The row is kept open because the login count, IP and time are written back to it after
        ' the check.
        RsAdmin = DBMS.Execute("select * from Asean_admin where M_Userid='" & Replace(A_userid, "'", "''") & "'", 2, 2)
        If RsAdmin Is Nothing OrElse RsAdmin.EOF Then
            AppFun.ShowErrorMessage("用户名或密码错误！|")
            Exit Sub
        End If
        ' An unknown user and a wrong password give the same message.
        If RsAdmin.Fields("M_Password").Value <> A_pass Then
            AppFun.ShowErrorMessage("用户名或密码错误！|")
            Exit Sub
        End If
        Response.Cookies("AdminLogin").Item("A_userid") = A_userid
        Response.Cookies("AdminLogin").Item("A_Login") = A_userid & A_pass
        ' The cookie takes the new count, which is the stored count plus one with null read as 0
        ' (null gives 1), the same value written to the row below.
        Response.Cookies("AdminLogin").Item("A_menber") = AppFun.IsNull(RsAdmin.Fields("M_LoginCount").Value, 0) + 1
        Response.Cookies("AdminLogin").Item("A_pass") = A_pass
        Response.Cookies("AdminLogin").Item("A_Role") = RsAdmin.Fields("M_Role").Value
        Response.Cookies("AdminLogin").Item("A_Purview") = RsAdmin.Fields("Purview").Value
        RsAdmin.Fields("M_LoginCount").Value = AppFun.IsNull(RsAdmin.Fields("M_LoginCount").Value, 0) + 1
        RsAdmin.Fields("M_LoginIP").Value = Request.ServerVariables("REMOTE_ADDR")
        RsAdmin.Fields("M_LoginTime").Value = Now
        ' Saves the count, IP and time to the admin row before the redirect.
        RsAdmin.Update()
        RsAdmin.Close()
        RsAdmin = Nothing
        Response.Redirect("Admin_index.aspx")
    End Sub

    Sub Logout()
        ' Clearing drops cookies queued for this response; the expired AdminLogin cookie then
        ' makes the browser delete its stored login.
        Response.Cookies.Clear()
        Response.Cookies("AdminLogin").Expires = Now.AddDays(-1)
        Response.Redirect("~/index.html")
    End Sub
End Class
