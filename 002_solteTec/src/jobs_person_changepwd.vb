''' <summary>
''' Changes the logged-in person's password. The old and new values are hashed with PersonId, and
''' the old hash must match the stored one before the new hash is written. An empty "pwd" field
''' exits at once, so the page just renders without acting.
''' </summary>
Public Class jobs_person_changepwd
    Inherits JobLoginPage
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim pwd = Request.Form("pwd")
        Dim dpwd, rs
        If pwd = "" Then
            Exit Sub
        Else
            ' PersonId is used as the hash argument, matching registration, which hashes with the
            ' user name.
            pwd = AppFun.MD5Encrypt(pwd, PersonId)
            dpwd = AppFun.MD5Encrypt(Request.Form("newpwd"), PersonId)
        End If
        ' The row is opened with 3, 3 so that its pwd field can be overwritten in place through
        ' the same recordset.
        rs = dbms.Execute("select * from person where uname='" & Replace(PersonId, "'", "''") & "' and pwd='" & pwd & "'", 3, 3)
        ' No row means the old password hash did not match for this user.
        If rs.bof Or rs.eof Then
            Response.Write("<SCRIPT language=JavaScript>alert('原密码输入错误，请您重新输入！');</SCRIPT>")
            Exit Sub
        Else
            rs.Fields("pwd").Value = dpwd
            rs.update()
            rs.close()
            Response.Write("<SCRIPT language=JavaScript>alert('您的密码修改成功，请牢记新密码！');")
            ' After a successful change the browser is sent to main.aspx.
            Response.Write("this.location.href='main.aspx';</SCRIPT>")
            Exit Sub
        End If
        
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
