Imports solteTec.AppFun
Imports solteTec.DBMS
Public Class jobs_person_viewmail : Inherits JobLoginPage
    Protected rs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Buffer = True
        ' The delete only matches when reid equals the logged-in PersonId; Response.End stops the
        ' page after the alert and window close.
        If NotNull(Request("del")) Then
            DBMS.ExecCommand("delete from pmailbox where id=" & Val(Request("del")) & " and reid=?", PersonId)
            Response.Write("<SCRIPT language=JavaScript>alert('信件删除成功！请刷新登陆页');")
            Response.Write("javascript:window.close();</SCRIPT>")
            Response.End()
        End If
        ' The message is fetched by id and also by reid, so a person only sees their own mail; no
        ' match alerts and closes the window.
        rs = DBMS.ExecCommand("select * from pmailbox where id=? and reid=?", CLng(Val(Request("id"))), PersonId)
        If rs.BOF Or rs.EOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('信件不存在或已被删除！');")
            Response.Write("javascript:window.close();</SCRIPT>")
            Response.End()
        End If
        ' When newmail reads as 0 the message is set to 1 on viewing, marking it as opened.
        If IsNull(rs.Fields("newmail").Value, 0) = 0 Then
            ExecNonQuery("update pmailbox set newmail=1 where id=" & Val(Request("id")), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        End If
    End Sub

    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        Close()
    End Sub
End Class
