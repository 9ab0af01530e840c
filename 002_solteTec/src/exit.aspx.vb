''' <summary>
''' Logs the person out by expiring the JobPerson cookie, abandoning the session and writing a
''' script that alerts and returns the browser to the index page; Page_Loaded closes the shared DBMS
''' connection.
''' </summary>
Public Class jobs_person_exit
    Inherits ChannelPage
    Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If Not (Response.Cookies("JobPerson") Is Nothing) Then
            ' An expiry date of yesterday makes the browser drop the cookie when this response
            ' carries it.
            Response.Cookies("JobPerson").Expires = DateTime.Today.AddDays(-1)
        End If
        If Not (Request.Cookies("JobPerson") Is Nothing) Then
            Request.Cookies("JobPerson").Expires = DateTime.Today.AddDays(-1)
        End If
        Session.Abandon()
        Response.Write("<SCRIPT language=JavaScript>alert('您以成功退出登录，点击确定返回首页！');")
        Response.Write("this.location.href='../index.aspx';</SCRIPT>")
    End Sub
    Protected Sub Page_Loaded()
        Call DBMS.Close()
    End Sub
End Class
