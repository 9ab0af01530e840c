''' <summary>
''' Searches the current channel type for approved, non-deleted records whose Title or Content
''' contains the keyword. Results are paged ten to a page, and the rs recordset is handed to the
''' base page through Recordsets.
''' </summary>
Public Class Article_search
    Inherits TempletPage
    Protected keyword As String
    Protected rs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim news As Object = AppFun.IsNull(Request("news"), 0)
        keyword = Request("keyword")
        Dim sql As Object = "select * from Asean_" & ChannelType & ""

        If news = 0 Then
            sql &= " where Title like '%" & Replace(keyword, "'", "''") & "%'"
        ElseIf news = 1 Then
            sql &= " where Content like '%" & Replace(keyword, "'", "''") & "%'"
        Else
            sql &= " where Title like '%" & Replace(keyword, "'", "''") & "%'"
        End If
        sql &= " and Passed='1' and deled=0 "
        sql &= " order by Guding desc,Tuijian desc,Binpai desc,Toutiao desc,id desc"

        rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' The page size is fixed at 10 here, not read from a site setting. The page number from
        ' the request is applied only when rows exist.
        rs.PageSize = 10
        If rs.EOF = False Then rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        Recordsets.Add(rs)
    End Sub

    ''' <summary>
    ''' For example, "&lt;b&gt;a&amp;nbsp;b c&lt;/b&gt;" loses its tags, giving "a&amp;nbsp;b c".
    ''' Dropping the entity gives "ab c", and removing all whitespace gives "abc".
    ''' </summary>
    Protected Function DisableHtml(ByVal text As String) As String
        text = System.Text.RegularExpressions.Regex.Replace(text, "<.*?>", "")
        text = System.Text.RegularExpressions.Regex.Replace(text, "&\w{2,5};", "")
        text = System.Text.RegularExpressions.Regex.Replace(text, "\s", "")
        Return text
    End Function

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
