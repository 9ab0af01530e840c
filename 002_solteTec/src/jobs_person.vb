''' <summary>
''' Shows one résumé by id, adding one to its click count, and loads it only if the person has a
''' filled job field.
''' </summary>
Public Class jobs_person
    Inherits ChannelPage
    Protected rs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '简历信息
        Dim rid
        ' A missing id falls back to 0 before Val converts it.
        rid = Val(AppFun.IsNull(Request("id"), 0))
        DBMS.ExecNonQuery("update person set click=click+1 where id=" & rid, 1, 1)
        rs = DBMS.Execute("select * from person where IsNull(job,'')<>'' and id=" & rid, 1, 1)
        ' Unlike jobs_job, this page does not end the response after the alert script.
        If rs.EOF Or rs.BOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('对不起，该用户不存在或已被删除！');")
            Response.Write("javascript:window.close();</SCRIPT>")
        End if
    End Sub
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
