Imports System.Web.UI.WebControls

Public Class getpwd
    Inherits ClientPage

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim id = Request.QueryString("id")
        ' A non-numeric id redirects to the site root. The id is later put straight into SQL and
        ' passed to CLng, so it has to be numeric here.
        If Not IsNumeric(id) Then Response.Redirect("/")
        ' pwd runs only when the form posts sendok = "OK"; any other request just renders the
        ' page.
        If Request.Form("sendok") = "OK" Then
            pwd()
        End If
    End Sub
    Sub pwd()
        Dim id, newpassword, password, username, email, realname, sql, result
        id = Request.QueryString("id")
        username = Request.Form("username")
        email = Request.Form("email")
        newpassword = Request.Form("newPassword")
        realname = Request.Form("realname")
        sql = "SELECT Count(*) FROM Asean_Member WHERE id=" & id & " and M_Userid='" & Replace(username, "'", "''") & "' and M_Email='" & Replace(email, "'", "''") & "' and M_Name='" & Replace(realname, "'", "''") & "'"
        result = DBMS.ExecScalar(sql)
        ' A reset needs one matching row for the id, login name, email and real name, and a
        ' session value equal to the token forgetpwd1 mailed. OrElse skips the password query when
        ' the count is 0.
        If result = 0 OrElse AppFun.MD5Encrypt("" & DBMS.ExecCommand("SELECT M_Password FROM Asean_Member WHERE id=?", CLng(id))("M_Password").Value, id) <> Request.QueryString("session") Then
            Response.Write("<script>alert('输入的信息与注册的信息不符!');window.open('/','_self')</script>")
        Else
            ' The new password is hashed with the login name as the key.
            password = AppFun.MD5Encrypt(newpassword, username)
            sql = "UPDATE Asean_Member SET M_password='" & password & "' WHERE id=" & id
            DBMS.ExecNonQuery(sql)
            ' JavaScriptStringEncode escapes the password so it fits inside the quoted alert text.
            Response.Write("<script>alert('密码修改成功，请记住你的新密码:" & System.Web.HttpUtility.JavaScriptStringEncode(newpassword) & "');window.open('/','_self')</script>")
        End If
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
