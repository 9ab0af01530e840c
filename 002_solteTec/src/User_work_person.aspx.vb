Imports ADODB
Imports b2b.DBMS
Public Class user_User_work_person
    Inherits MemberLoginPage
    Protected Rsm As Recordset
    Protected rs1 As Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request("send") = "Del" Then
            Dim recordId = AppFun.IsNull(Request.QueryString("Id"), 0)
            ' A missing Id defaults to 0 and is reported as not found. This page deletes from
            ' Asean_worksbox, scoped by reid.
            If recordId = 0 Then
                AppFun.ShowAlertMessage("找不到相应记录！", "User_work_person.aspx", True)
                Response.End()
            End If
            DBMS.ExecNonQuery("delete Asean_worksbox Where reid='" & AppConst.CookieUserID & "' And id=" & recordId, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            ' The script reloads the page without send=Del, so a refresh does not delete again.
            Response.Write("<script language=javascript>" & vbCrLf & "alert(""记录已成功删除！"");" & vbCrLf & "location='User_work_person.aspx'" & vbCrLf & "</script>")
        End If
        ' The subquery adds pid, the id of the person row whose uname equals the message's
        ' senduid. Pid is NULL when the sender has no person row.
        Rsm = DBMS.Execute("select pid = (select id from person where uname=Asean_worksbox.senduid), * from Asean_worksbox where reid='" & AppConst.CookieUserID & "' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim page = AppFun.IsNull(Request("page"), 1)
        Rsm.PageSize = AppConst.SiteListnum
        ' Paging is applied only when the member has received messages.
        If Not Rsm.EOF Then Rsm.AbsolutePage = CInt(page)
    End Sub

    Protected Sub Page_Loaded()
        Rsm.Close()
        Rsm = Nothing
        ' rs1 is closed only when it has been assigned.
        If rs1 IsNot Nothing Then rs1.Close()
        rs1 = Nothing
        DBMS.Close()
    End Sub
End Class
