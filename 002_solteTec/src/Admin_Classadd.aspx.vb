''' <summary>
''' Suggests the next big-class order as MAX(PBC_reorder)+1, for example 5 after orders 1 to 4, or 1
''' when the table is empty.
''' </summary>
Public Class Admin_Admin_Classadd : Inherits AdminPurviewPage
    Protected num As Integer
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property

    Public Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim i = DBMS.ExecScalar("SELECT MAX(PBC_reorder) + 1 FROM Asean_BigClass", New Object() {})
        num = AppFun.IsNull(i, 1)
    End Sub
End Class
