''' <summary>
''' Edits one of the member's own certificates. Page_Load first applies a posted change through Add,
''' then loads the record named by the query-string id into rse for display. Both queries filter on
''' the cookie user ID, so an id owned by another member matches no row. Page_Loaded closes rse and
''' the connection.
''' </summary>
Public Class user_user_honor_edit
    Inherits MemberLoginPage

    Protected rse As ADODB.Recordset

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request.Form("send") = "isok" Then
            Add()
        End If
        Dim id
        ' A missing id falls back to 0 and is reported as invalid; Val turns the value into a
        ' number before it is placed in the SQL.
        id = AppFun.IsNull(Request.QueryString("id"), 0)
        If id = 0 Then AppFun.ShowErrorMessage("证书ID代码无效！")
        rse = DBMS.Execute("select * from Asean_honor where id=" & Val(id) & " and H_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Sub Add()
        Dim id
        id = CLng(Request.Form("id"))
        Dim sql
        sql = DBMS.Execute("select * from Asean_honor where id=" & id & " and H_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        If sql.EOF Then
            sql.Close()
            sql = Nothing
            AppFun.ShowErrorMessage("证书ID代码无效！")
            Exit Sub
        End If
        sql("h_name").Value = Request.Form("h_name")
        sql("h_setup").Value = Request.Form("h_setup")
        sql("h_starttime").Value = Request.Form("h_starttime")
        sql("h_endtime").Value = Request.Form("h_endtime")
        sql("h_Pic").Value = Request.Form("h_Pic")
        sql.Update()
        sql.Close()
        sql = Nothing
        AppFun.ShowAlertMessage("您的证书修改已成功!", "user_honor_list.aspx", True)

        If Err.Number <> 0 Then AppFun.ShowErrorMessage("对不起！程序在写入图片库的过程中发生了错误！|请与管理员联系！|")
    End Sub

    Protected Sub Page_Loaded()
        rse.Close()
        rse = Nothing
        DBMS.Close()
    End Sub

End Class
