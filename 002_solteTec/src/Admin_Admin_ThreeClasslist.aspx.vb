Imports ADODB

Public Class Admin_Admin_ThreeClasslist
    Inherits AdminPurviewPage

    ''' <summary>
    ''' Listing read by the markup and closed in Page_Loaded.
    ''' </summary>
    Protected rssort As Recordset
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sid
        sid = CInt(Request.QueryString("id"))
        Dim sql
        ' The left join keeps each row even without a parent and adds the parent's PSC_name; only
        ' children of the requested SmallClassID are returned.
        sql = "select Asean_ThreeClass.*,Asean_SmallClass.PSC_name from Asean_ThreeClass left join Asean_SmallClass on (Asean_SmallClass.id=Asean_ThreeClass.SmallClassID) where SmallClassID=" & sid & ""
        ' Rows are sorted by NumOrder, and ties show the newest id first.
        sql = sql & " order by Asean_ThreeClass.NumOrder asc,Asean_ThreeClass.id desc"
        rssort = DBMS.Execute(sql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        rssort.Close()
        rssort = Nothing
        DBMS.Close()
    End Sub
End Class
