''' <summary>
''' Logs the cookie member out by clearing M_online and M_SessionID in Asean_Member, emptying the
''' MemberLogin cookie and abandoning the session. It then redirects to the Goto query value only
''' when IsLocalUrl accepts it, and otherwise to ~/index.html.
''' </summary>
Public Class user_user_system_exit
    Inherits SafePage
    Protected Sub Page_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DBMS.ExecNonQuery("update Asean_Member set M_online=0,M_SessionID=null where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Response.Cookies("MemberLogin").Value = ""
        Session.Abandon()
        Dim GotoUrl As Object = Request.QueryString("Goto")
        If AppFun.IsNull(GotoUrl) OrElse Not IsLocalUrl(CStr(GotoUrl)) Then
            Response.Redirect("~/index.html")
        Else
            Response.Redirect(CStr(GotoUrl))
        End If
    End Sub

    Private Shared Function IsLocalUrl(ByVal url As String) As Boolean
        Dim u As String = url.Trim().Replace("\", "/")
        Dim abs As Uri = Nothing
        Return u.Length > 0 AndAlso Not u.StartsWith("//") AndAlso Uri.TryCreate(u, UriKind.Relative, abs)
    End Function

End Class
