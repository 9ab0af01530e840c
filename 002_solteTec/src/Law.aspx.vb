''' <summary>
''' Reads C_Law from Asean_config into C_copyright for the markup, then closes the database
''' connection.
''' </summary>
Public Class Law
    Inherits BasePage

    Protected C_copyright
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        C_copyright = DBMS.ExecScalar("select C_Law from Asean_config")
        DBMS.Close()
    End Sub
End Class
