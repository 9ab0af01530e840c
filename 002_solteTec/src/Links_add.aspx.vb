''' <summary>
''' Page for adding links; it only declares the "Friend" right it requires.
''' </summary>
Public Class Admin_Links_add
    Inherits AdminPurviewPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Friend"
        End Get
    End Property
End Class
