''' <summary>
''' Lists job postings with a non-empty job field, newest first, and positions the recordset at the
''' requested page for the template to render.
''' </summary>
Public Class jobs_jobs
    Inherits ChannelPage
    Protected rsw As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '招聘信息
        Dim Sql As String = "select * from SQL_works where IsNull(job,'')<>'' order by id desc"
        rsw = DBMS.Execute(Sql, 1, 1)
        rsw.PageSize = AppConst.SiteListnum
        ' An empty result skips paging, so AbsolutePage is never set on an empty recordset.
        If Not rsw.EOF Then
            Dim pageNum As Integer
            ' A missing, non-numeric or too-small page becomes 1. For example, page=9 with a
            ' PageCount of 4 is lowered to 4.
            If Not Integer.TryParse(Request("page"), pageNum) OrElse pageNum < 1 Then pageNum = 1
            If pageNum > rsw.PageCount Then pageNum = rsw.PageCount
            rsw.AbsolutePage = pageNum
        End If
    End Sub

    Protected Sub Page_Loaded()
        rsw.Close()
        rsw = Nothing
        DBMS.Close()
    End Sub
End Class
