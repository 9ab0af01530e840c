''' <summary>
''' Opens all case records sorted by ontop, then unit, then newest id. Results are paged ten to a
''' page using PageNum from the base page.
''' </summary>
Public Class case_index
    Inherits TempletPage
    Protected rs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rs = DBMS.Execute("select * from Asean_case order by ontop desc,unit desc,id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rs.PageSize = 10
        ' The page is set only when rows exist, leaving rs at EOF for an empty table.
        If rs.EOF = False Then rs.AbsolutePage = PageNum
        Recordsets.Add(rs)
    End Sub

    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
