Imports System
Imports System.Data.SqlClient
Public Class CopyRight : Inherits BasePage
    Protected C_copyright
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        C_copyright = DBMS.ExecScalar("select C_copyright from Asean_config")
        DBMS.Close()
    End Sub
End Class
