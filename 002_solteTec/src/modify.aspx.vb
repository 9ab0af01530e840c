Imports ADODB
Public Class jobs_person_modify
    Inherits JobLoginPage
    Protected rs As ADODB.Recordset
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Buffer = True
        Dim uname As String = Replace(PersonId, "'", "''")
        ' With del=true the account is cancelled after the outside-submission check: rows go from
        ' cfavorite, person, pmailbox and pfavorite, then an alert sends the browser to the site
        ' root and the response ends.
        If Request("del") = "true" Then '注销
            If AppFun.CheckFromOuter() Then AppFun.ShowErrorMessage("禁止从外部提交数据！|")
            ' cfavorite must be cleared first, because its subquery finds the person's id through
            ' the person row deleted on the next line.
            DBMS.ExecCommand("delete from cfavorite where fuid in (select id from person where uname=?)", PersonId)
            DBMS.ExecNonQuery("delete from person where uname='" & uname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from pmailbox where reid='" & uname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from pfavorite where uname='" & uname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Response.Write("<SCRIPT language=JavaScript>alert('用户注销成功！');")
            Response.Write("this.location.href='../';</SCRIPT>")
            Response.End()
        End If
        ' A row matches only if job differs from a literal double-quote string; without one an
        ' alert steps the browser back, but no Response.End follows, so the page continues.
        rs = DBMS.Execute("select * from person where uname='" & uname & "'and job<>'""'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        If rs.EOF Or rs.BOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('您尚未登录求职简历，请先登录求职简历！');")
            Response.Write("javascript:history.go(-1)</SCRIPT>")
        End If
    End Sub
    Protected Sub Page_Loaded()
        Call DBMS.Close()
    End Sub
End Class
