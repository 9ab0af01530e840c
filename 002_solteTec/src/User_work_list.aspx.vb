Imports ADODB
Imports b2b.DBMS
Public Class user_User_work_list
    Inherits MemberLoginPage
    Protected Rs As Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request("send") = "Del" Then
            ' A missing Id falls back to 0 and is reported as not found, so no delete is
            ' attempted.
            Me.ID = AppFun.IsNull(Request.QueryString("Id"), 0)
            If Me.ID = 0 Then
                AppFun.ShowAlertMessage("找不到相应记录！", "User_work_list.aspx", True)
                Response.End()
            End If
            ' Single quotes in the cookie user id are doubled so the value stays inside the SQL
            ' string literal. The delete only touches the member's own postings.
            DBMS.ExecNonQuery("delete Asean_works Where uname='" & Replace(AppConst.CookieUserID, "'", "''") & "' And Id=" & Me.ID, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            ' The script reloads the list without send=Del, so refreshing afterwards does not
            ' repeat the delete.
            Response.Write("<script language=javascript>" & vbCrLf & "alert(""记录已成功删除！"");" & vbCrLf & "location='User_work_list.aspx'" & vbCrLf & "</script>")
        End If
        Rs = DBMS.Execute("select * from Asean_works where uname='" & Replace(AppConst.CookieUserID, "'", "''") & "' order by id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' Val and Int turn the page into a whole number, which is then clamped. For example, "abc"
        ' gives 0 and becomes 1, and 9 with only 3 pages becomes 3.
        Dim page = Int(Val(AppFun.IsNull(Request("page"), "1")))
        ' The page size is fixed at 20 here rather than taken from AppConst.SiteListnum.
        Rs.PageSize = 20
        If Not (Rs.EOF) Then
            If page < 1 Then page = 1
            If page > Rs.PageCount Then page = Rs.PageCount
            Rs.AbsolutePage = page
        End If
    End Sub

    Protected Sub Page_Loaded()
        ' Closes Rs only when it exists and its state includes adStateOpen, then closes the
        ' connection.
        If Rs IsNot Nothing AndAlso (Rs.State And ObjectStateEnum.adStateOpen) <> 0 Then Rs.Close()
        DBMS.Close()
    End Sub

End Class
