Imports ADODB
Public Class jobs_person_mailbox
    Inherits JobLoginPage
    Protected rs As Recordset, mailnum
    Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Buffer = True
        If AppFun.NotNull(Request("del")) Then
            ' reid is bound to PersonId, so only this person's own mail is deleted; Val turns a
            ' non-numeric del into 0.
            DBMS.ExecCommand("delete from pmailbox where id=" & Val(Request("del")) & " and reid=?", PersonId)
        End If
        Dim uname As String = Replace(PersonId, "'", "''")
        ' mailnum counts this person's messages with newmail=0 and is exposed to the markup.
        mailnum = DBMS.ExecScalar("select count(1) from pmailbox where reid='" & uname & "'and newmail=0")
        rs = DBMS.Execute("select * from pmailbox where reid='" & uname & "' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' An empty mailbox gives an alert, a redirect to main.aspx and an ended response.
        If rs.EOF And rs.BOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('对不起，您的信箱内暂无信件…………！');")
            Response.Write("this.location.href='main.aspx';</SCRIPT>")
            Response.End()
        End If
        rs.PageSize = AppConst.SiteListnum
        ' AbsolutePage is set only when rows exist; the page parameter defaults to 1.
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
