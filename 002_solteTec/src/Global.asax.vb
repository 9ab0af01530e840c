''' <summary>
''' Keeps an application-wide count of live sessions in the "user_sessions" slot. Session_Start
''' raises it and Session_End lowers it, each inside Application.Lock/UnLock so that two sessions
''' starting or ending together can't lose an update. When a session ends, any member whose
''' M_SessionID equals that session's id is marked offline and has the id cleared. Startup calls
''' MakeHtml.StartupMakeTime and shutdown calls MakeHtml.SetActive(False). Each request's response
''' charset is set to utf-8.
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        Application("user_sessions") = 0
        MakeHtml.StartupMakeTime()
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Application.Lock()
        Application("user_sessions") = CInt(Application("user_sessions")) + 1
        Application.UnLock()
    End Sub

    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        Response.Charset = "utf-8"

    End Sub

    Sub Application_AuthenticateRequest(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        Application.Lock()
        Application("user_sessions") = CInt(Application("user_sessions")) - 1
        Application.UnLock()
        DBMS.Execute("update Asean_Member set M_online=0,M_SessionID=null where M_SessionID='" & Session.SessionID & "'")
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        MakeHtml.SetActive(False)
    End Sub

End Class
