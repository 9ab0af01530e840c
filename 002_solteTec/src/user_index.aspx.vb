''' <summary>
''' Sends visitors without a member user id to login.aspx and members to User_system_index.aspx.
''' </summary>
Public Class user_index
    Inherits System.Web.UI.Page

    Protected Overrides Sub OnPreInit(ByVal e As EventArgs)
        If IsNull(CookieUserID) Then
            Response.Redirect("login.aspx")
        Else
            Response.Redirect("User_system_index.aspx")
        End If

    End Sub

End Class
