Imports ADODB
Public Class jobs_person_favorite
    Inherits JobLoginPage
    Protected rs As Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Doubling single quotes lets the person id sit inside the quoted SQL literals that both
        ' the delete and the select below use.
        Dim uname As String = Replace(PersonId, "'", "''")
        ' A non-empty del removes that job from this person's favorites before the list is read,
        ' so the page already omits it.
        If AppFun.NotNull(Request("del")) Then
            DBMS.ExecNonQuery("delete from pfavorite where uname='" & uname & "' and fuid='" & Replace(Request("del"), "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        End If
        rs = DBMS.Execute("select * from SQL_works where id in (select distinct fuid from pfavorite where uname='" & uname & "') order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' EOF and BOF both true means no rows, so an alert sends the browser to main.aspx and
        ' Response.End stops the page.
        If rs.EOF And rs.BOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('对不起，您的职位库暂无职位…………！');")
            Response.Write("this.location.href='main.aspx';</SCRIPT>")
            Response.End()
        End If
        ' Rows are split into pages of the site-wide list size, and the page parameter, defaulting
        ' to 1, picks the page shown.
        rs.PageSize = AppConst.SiteListnum
        If Not rs.EOF Then
            rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        End If
    End Sub
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        Call DBMS.Close()
    End Sub
End Class
