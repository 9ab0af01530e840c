''' <summary>
''' Renders the member error page; Page_Load does no work.
''' </summary>
Public Class user_User_system_error
    Inherits SafePage

    Sub Page_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
