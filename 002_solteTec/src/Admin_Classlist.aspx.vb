''' <summary>
''' Opens a read-only recordset of all big classes, ordered by PBC_reorder ascending and newest id
''' first within equal orders. The recordset is kept in rssort for the page, and Page_Loaded closes
''' it along with DBMS.
''' </summary>
Public Class Admin_Admin_Classlist : Inherits AdminPurviewPage
    Protected rssort
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property

    Public Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        rssort = DBMS.Execute("select * from Asean_BigClass Order By PBC_reorder Asc,id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub
    Protected Sub Page_Loaded()
        rssort.Close()
        rssort = Nothing
        DBMS.Close()
    End Sub
End Class
