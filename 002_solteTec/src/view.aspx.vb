''' <summary>
''' Counts a view of the person with the request's id, then loads that row into rs only when its job
''' column is non-empty; otherwise it shows an alert and closes the window.
''' </summary>
Public Class user_user_person_view
    Inherits MemberLoginPage

    Protected rs As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Sid, Job
        Sid = AppFun.IsNull(Request("id"), 0)
        ' The counter rises before the job check, so a hit is counted even when the page then
        ' closes.
        DBMS.execNonquery("update person set click=click+1 where id=" & Val(sid), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Job="select * from person where IsNull(job, '')<>'' and id=" & Val(Sid)
        rs=DBMS.execute(Job, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

        If rs.eof Or rs.bof Then
            response.Write("<SCRIPT language=JavaScript>alert('对不起，该用户不存在或已被删除！');")
            Response.Write("javascript:window.close();</SCRIPT>")
            Response.End

        End If

    End Sub

    Protected Sub Page_Loaded()
        DBMS.close()
    End Sub

End Class
