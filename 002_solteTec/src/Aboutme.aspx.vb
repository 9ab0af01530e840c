Option Strict Off
Option Explicit On
Public Class Aboutme
	Inherits BasePage

    ''' <summary>
    ''' Read by the page markup.
    ''' </summary>
    Protected C_AboutMe

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Only the first row of Asean_config is used.
		C_AboutMe = DBMS.ExecScalar("SELECT TOP 1 C_aboutme FROM Asean_config")
	End Sub
End Class
