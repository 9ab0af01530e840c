''' <summary>
''' Shows one job posting chosen by the uid and id request values, adding one to its click count
''' first. If no SQL_works row matches, it writes a script that alerts and closes the window, then
''' ends the response.
''' </summary>
Public Class jobs_job
    Inherits ChannelPage
    Protected rs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '招聘信息
        Response.Buffer = True
        Dim username, rid
        username = Replace(Request("uid"), "'", "''")
        ' Val keeps only a leading number: "12abc" gives 12 and "abc" gives 0.
        rid = Val(Request("id"))
        ' The counter is raised in asean_works before the existence check, so the update simply
        ' affects no rows when nothing matches.
        DBMS.ExecNonQuery("update asean_works set click=click+1 where id=" & rid & " and uname='" & username & "'", 1, 1)
        rs = DBMS.Execute("select * from SQL_works where id=" & rid & " and uname='" & username & "'", 1, 1)
        If rs.EOF Or rs.BOF Then
            Response.Write("<SCRIPT language=JavaScript>alert('对不起，该用户不存在或已被删除！');")
            Response.Write("javascript:window.close();</SCRIPT>")
            Response.End()
        End If

        
    End Sub
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
