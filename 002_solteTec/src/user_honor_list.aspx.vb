''' <summary>
''' Lists the member's certificates page by page and handles deletion. A request with action=del
''' removes the given record, lowers the member's Asean_jifeng counter and redirects back.
''' Otherwise, members of level 6 or above get Rs, their Asean_honor rows with the highest Id first,
''' set to the requested page.
''' </summary>
Public Class user_User_honor_list
    Inherits MemberLoginPage

    Protected Rs As ADODB.Recordset


    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim [MyClass], action
        [MyClass] = AppFun.IsNull(Request("C"), 0)
        action = Request.QueryString("action")
        If action = "del" Then del()
        If AppFun.GetMemberHabitus(Nothing) < 6 Then
            Response.Redirect("User_system_error.aspx?action=honor")
        End If
        Rs = DBMS.Execute("Select * from Asean_honor Where H_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "' Order by Id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim sclass
        sclass = AppFun.IsNull(Request("class"), 0)
        Rs.PageSize = AppConst.SiteListnum
        ' AbsolutePage is set only when rows exist, because ADO rejects page positioning on an
        ' empty recordset. With PageSize 10 and page=3, the cursor lands on the 21st row.
        If Not Rs.EOF Then Rs.AbsolutePage = AppFun.IsNull(Request("page"), 1)
    End Sub

    Sub del()
        DBMS.Execute("delete Asean_honor where id=" & Val(AppFun.IsNull(Request("id"), 0)) & " and H_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Dim pointsRs
        pointsRs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        ' If no counter row exists, one is created without setting D_num; otherwise D_num drops by
        ' one.
        If pointsRs.eof Then
            pointsRs.addnew()
            pointsRs("D_userid").Value = AppConst.CookieUserID
            pointsRs("D_starttime").Value = Date.Now()
            pointsRs("D_endtime").Value = Date.Now.AddDays(1)
            pointsRs("D_ip").Value = Request.ServerVariables("REMOTE_ADDR")
            pointsRs.update()
            pointsRs.close()
            pointsRs = Nothing
        Else
            pointsRs("D_num").Value = pointsRs("D_num").Value - 1
            pointsRs.update()
            pointsRs.close()
            pointsRs = Nothing
        End If
        ' Redirecting to the plain list URL drops action=del, so reloading the page does not
        ' repeat the delete.
        Response.Redirect("user_honor_list.aspx")

    End Sub

    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub
End Class
