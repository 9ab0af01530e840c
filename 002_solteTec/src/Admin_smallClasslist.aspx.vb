' Opens, for the page to render, the small classes that belong to the big class given by the id
' query value, each joined with its parent's PBC_name.
Option Strict Off
Option Explicit On
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports System.Web


Partial Class Admin_Admin_smallClasslist
    Inherits AdminPurviewPage

    Protected rssort As ADODB.Recordset

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "System"
        End Get
    End Property

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim id
        ' A missing id becomes 0 through CInt; a non-numeric one throws.
        id = CInt(Request.QueryString("id"))
        Dim sql1 = "select Asean_SmallClass.*,Asean_BigClass.PBC_name from Asean_SmallClass left join Asean_BigClass on (Asean_BigClass.id=Asean_SmallClass.PSC_bigid) where PSC_bigid=" & id & ""

        ' Entries with equal reorder values list the higher id first.
        sql1 = sql1 & " order by Asean_SmallClass.PSC_reorder asc,Asean_SmallClass.id desc"

        rssort = DBMS.Execute(sql1, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        rssort.Close()
        rssort = Nothing
        DBMS.Close()
    End Sub
End Class
