Imports System
Imports ADODB

Public Class Admin_Admin_manager_password
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Unlike the manager pages, this page requires the "System" level.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As [Object], ByVal e As System.EventArgs) Handles Me.Load
        ' The password change runs only when the form's _send field is "modify".
        Dim actiontype = Request.Form("_send")
        If actiontype = "modify" Then
            modifypwd()
        End If
    End Sub

    '修改密码
    Sub modifypwd()
        ' The checks run in order: old password, then non-empty, then both entries match, then
        ' length. Each failure shows an error and ends the response.
        Dim passA = Request.Form("A_passA")
        Dim passB = Request.Form("A_passB")
        Dim A_userid = GetCookie("AdminLogin", "A_userid")
        ' The old password is hashed with the cookie's user id and compared to the hash stored in
        ' the cookie, not to the database row.
        Dim A_oldpass = MD5Encrypt(Request.Form("A_oldpass"), A_userid)
        Dim A_Getpass = GetCookie("AdminLogin", "A_pass")
        If A_oldpass = A_Getpass Then
            If passA <> "" Then
                If passA = passB Then
                    ' The length check means "12345" is rejected and "123456" is accepted.
                    If Len(passA) >= 6 Then
                        ' Quotes in the user id are doubled so it can sit inside the quoted where
                        ' clause.
                        Dim sql = "Update Asean_admin set M_Password='" & MD5Encrypt(passA, A_userid) & "' where M_Userid='" & Replace(A_userid, "'", "''") & "'"
                        DBMS.ExecNonQuery(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
                        ' Clearing the login cookies and setting A_Login to "logout" forces a
                        ' fresh login, and the script sends the browser to index.aspx.
                        Response.Cookies("AdminLogin")("A_userid") = ""
                        Response.Cookies("AdminLogin")("A_pass") = ""
                        Response.Cookies("AdminLogin")("A_Login") = "logout"
                        Response.Write("<script language=javascript>" & vbCrLf & "alert(""密码修改成功, 点击返回重新登陆！"");" & vbCrLf & "location='index.aspx',target='_top'" & vbCrLf & "</script>")
                    Else
                        ShowErrorMessage("您设置的密码长度不能小于6位,修改密码失败！   <a href='" & AppConst.ManagePath & "/Admin_manager_password.aspx'>重新修改</a>|")
                        Response.End()
                    End If
                Else
                    ShowErrorMessage("两次密码不一至,修改密码失败！   <a href='" & AppConst.ManagePath & "/Admin_manager_password.aspx'>重新修改</a>|")
                    Response.End()
                End If
            Else
                ShowErrorMessage("密码不能空,修改密码失败！    <a href='" & AppConst.ManagePath & "/Admin_manager_password.aspx'>重新修改</a>|")
                Response.End()
            End If
        Else
            ShowErrorMessage("旧密码不正确,修改密码失败！    <a href='" & AppConst.ManagePath & "/Admin_manager_password.aspx'>重新修改</a>|")
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' Only the connection is closed, because this page opens no recordsets of its own.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
