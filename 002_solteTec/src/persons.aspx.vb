Imports solteTec.AppFun
Imports solteTec.DBMS
Imports solteTec.AppConst
Public Class jobs_persons : Inherits ChannelPage
    Protected rs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only persons with a non-empty job are listed, newest id first; the keyset cursor lets
        ' PageSize, PageCount and AbsolutePage be used for paging.
        rs = Execute("select * from person where IsNull(job, '')<>'' order by id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rs.PageSize = SiteListnum
        If Not rs.EOF Then
            Dim pageNum As Integer
            ' A missing, non-numeric or below-1 page becomes 1 and one past the end is clamped:
            ' with 25 rows and 10 per page, page=9 shows page 3.
            If Not Integer.TryParse(Request("page"), pageNum) OrElse pageNum < 1 Then pageNum = 1
            If pageNum > rs.PageCount Then pageNum = rs.PageCount
            rs.AbsolutePage = pageNum
        End If
    End Sub


    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        Close()
    End Sub

End Class
