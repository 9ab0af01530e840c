''' <summary>
''' Lets a member of level 6 or above publish a certificate. On a post with send=isok, Add first
''' raises the member's counter row in Asean_jifeng, creating that row on first use. It then appends
''' a row to Asean_honor from the posted h_ fields, tagged with the cookie user ID. Page_Loaded
''' closes the shared DBMS connection afterwards.
''' </summary>
Public Class user_User_honor_add
    Inherits MemberLoginPage

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Response.Redirect ends the request, so members below level 6 never reach Add.
        If AppFun.GetMemberHabitus(Nothing) < 6 Then
            Response.Redirect("User_system_error.aspx?action=honor")
        End If
        If Request.Form("send") = "isok" Then
            Add()
        End If
    End Sub

    Sub Add()
        Dim dhname
        Dim Dhsetup
        Dim Dhstart
        Dim Dhend
        Dim Dpic
        dhname = Request.Form("h_name")
        Dhsetup = Request.Form("h_setup")
        Dhstart = Request.Form("h_starttime")
        Dhend = Request.Form("h_endtime")
        Dpic = Request.Form("h_Pic")
        Dim rs
        rs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        ' With no counter row yet, one is created whose window runs from now to one day later; if
        ' AppFun.IsNull gives its fallback 0 for the empty new field, D_num starts at 1.
        If rs.eof Then
            rs.addnew()
            rs("D_userid").Value = AppConst.CookieUserID
            rs("D_num").Value = AppFun.IsNull(rs("D_num").Value, 0) + 1
            rs("D_starttime").Value = Date.Now()
            rs("D_endtime").Value = Date.Now.AddDays(1)
            rs("D_ip").Value = Request.ServerVariables("REMOTE_ADDR")
            rs.update()
        Else
            rs("D_num").Value = rs("D_num").Value + 1
            rs.update()
            rs.close()
            rs = Nothing
        End If

        Dim sql
        ' The table name is passed instead of a query, and the pessimistic lock makes the
        ' recordset updatable so AddNew can append the row.
        sql = DBMS.Execute("Asean_honor", ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockPessimistic)
        sql.Addnew()
        sql("h_name").Value = dhname
        sql("h_setup").Value = Dhsetup
        sql("h_starttime").Value = Dhstart
        sql("h_endtime").Value = Dhend
        sql("h_Pic").Value = Dpic
        sql("H_userid").Value = AppConst.CookieUserID
        sql.Update()
        sql.Close()
        sql = Nothing
        AppFun.ShowAlertMessage("您的证书已成功发布!", "user_honor_list.aspx", True)
    End Sub

    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
