' Saves a new Asean_voteclass record from the posted fields when the request's action is save. It
' then inserts one Asean_votelist row for each non-empty entry in the comma-separated xg list,
' pairing it with the color at the same index, and redirects to Admin_votelist.aspx. Page_Load
' drives Save, and Page_Loaded closes the shared DBMS connection.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports ADODB

Imports solteTec.Utils
Imports solteTec.AppConfig
Imports solteTec.AppFun
Imports solteTec.DBMS

Public Class Admin_Admin_votestep1
    Inherits solteTec.AdminPurviewPage

    ''' <summary>
    ''' Set on every load, not only on save, with 4 passed to IsNull as the fallback.
    ''' </summary>
    Protected count
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Vote"
        End Get
    End Property
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        count = IsNull(Request("count"), 4)
        If Request("action") = "save" Then
            Save()
        End If
    End Sub
    Public Sub Save()
        Dim Rs As Recordset = DBMS.Execute("Asean_voteclass", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        Rs.AddNew()
        Rs.Fields("title").Value = Request("title")
        Rs.Fields("style").value = Request("style")
        Rs.Fields("kg").value = IsTrue(Request("kg"))
        ' IsNull is given 2100-12-31 as the fallback before CDate, so a missing overtime is stored
        ' as that date.
        Rs.Fields("overtime").value = CDate(IsNull(Request("overtime"), "2100-12-31"))
        Rs.Fields("time").Value = DateTime.Today
        Rs.Update()
        ' The new id is read before Close, because the list rows below reference it as their
        ' class.
        Dim classid As Integer = Rs.Fields("id").value
        Rs.Close()
        Rs = Nothing
        '//写入拥票项
        Dim xg() As String = Request("xg").Split(",")
        ' color is read with the same index as xg, so it needs at least as many entries as xg; for
        ' xg "a,b" and color "red,blue", row a gets red and row b gets blue.
        Dim color() As String = Request("color").Split(",")
        Dim i As Integer
        For i = 0 To xg.Length - 1
            If (Not IsNull(xg(i))) Then
                Dim sql = "INSERT INTO Asean_votelist(vote,class,count,color) VALUES('{0}',{1},0,'{2}')"
                ' Quotes are doubled before the values are placed into the SQL text, and each new
                ' item's count starts at 0.
                Dim args = New [Object]() {xg(i).Replace("'", "''"), classid, color(i).Replace("'", "''")}
                DBMS.ExecScalar(sql, args)
            End If
        Next i

        Response.Redirect("Admin_votelist.aspx")
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
