''' <summary>
''' Vote code page that only requires the Vote purview.
''' </summary>
Public Class Admin_Admin_votecode
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Vote"
        End Get
    End Property
End Class
