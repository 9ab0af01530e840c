Imports System.Web.HttpContext

Public Class Admin_Tag_default
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Only supplies the purview key "Ghtml" to AdminPurviewPage.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property
End Class
