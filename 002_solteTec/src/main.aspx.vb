Imports ADODB
Public Class jobs_person_main
    Inherits JobLoginPage
    Protected rsw As Recordset, mailnum, jobIsNull, click
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim uname As String = Replace(PersonId, "'", "''")
        ' Same newmail=0 count as the mailbox page, shown on the person's start page.
        mailnum = DBMS.ExecScalar("select count(1) from pmailbox where reid='" & uname & "'and newmail=0")
        rsw = DBMS.Execute("select * from person where uname='" & uname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' click and the job flag are read from the person row before rsw is closed and reused for
        ' the ten newest jobs, which Page_Loaded closes.
        click = rsw.Fields("click").Value
        jobIsNull = AppFun.IsNull(rsw.Fields("job").Value)
        rsw.Close()
        rsw = Nothing
        rsw = DBMS.Execute("select top 10 * from SQL_works order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Sub
    Protected Sub Page_Loaded()
        rsw.Close()
        rsw = Nothing
        Call DBMS.Close()
    End Sub
End Class
