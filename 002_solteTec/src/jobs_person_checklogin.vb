''' <summary>
''' Checks a posted user name and password against the person table. On a match it stores the name
''' and a logged-in flag in the JobPerson cookie and redirects to main.aspx; otherwise it alerts and
''' goes back.
''' </summary>
Public Class jobs_person_checklogin
    Inherits SafePage
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim uname, pwd, rs
        uname = Request("uname")
        ' Hashed with the user name, the same way registration stored it.
        pwd = AppFun.MD5Encrypt(Request("pwd"), uname)

        rs = DBMS.ExecScalar("select * from person where uname='" & Replace(uname, "'", "''") & "' and pwd='" & pwd & "'")
        ' The scalar result is compared with zero, and a value above zero counts as a match.
        If rs <= 0 Then
            Call AppFun.ShowAlertMessage("错误的用户名、密码或您不是此类型用户，请重新输入！", "history.go(-1)", True)
        Else
            ' puid carries the user name, and logined marks the session as signed in.
            Response.Cookies("JobPerson")("puid") = uname
            Response.Cookies("JobPerson")("logined") = "True"
            Response.Redirect("main.aspx")
        End If
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
