' Computes num, the next PSC_reorder value for a new small class.
Option Strict Off
Option Explicit On
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web


Partial Class Admin_Admin_smallClassadd
    Inherits AdminPurviewPage

    Protected num As Integer
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim mum As Object
        ' With reorder values 1, 2 and 5 this gives 6. On an empty table MAX is NULL, so num falls
        ' back to 1.
        mum = DBMS.ExecScalar("SELECT MAX(PSC_reorder) + 1 FROM Asean_SmallClass")
        num = AppFun.IsNull(mum, 1)
    End Sub
End Class
