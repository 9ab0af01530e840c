Imports solteTec.AppDictionary

Public Class Admin_Admin_templet_tag
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Needs the same Ghtml purview as the SQL tag pages; there is no server logic.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Ghtml"
        End Get
    End Property
End Class
