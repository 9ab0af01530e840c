''' <summary>
''' Prepares the add form for third-level classes by proposing the next sort order: one past the
''' current maximum Numorder, or 1 when the table is empty.
''' </summary>
Public Class Admin_Admin_ThreeClassadd
    Inherits AdminPurviewPage

    Protected num As Integer
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        num = AppFun.IsNull(DBMS.ExecScalar("select MAX(Numorder) + 1 from Asean_ThreeClass"), 1)
    End Sub
End Class
