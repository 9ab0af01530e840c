Imports ADODB
''' <summary>
''' Handles a member's product and category actions chosen by the Action query value; each query is
''' limited to rows whose owner column matches CookieUserID, and each handler ends by alerting or
''' redirecting back to a list page.
''' </summary>
Public Class user_User_products_action
    Inherits MemberLoginPage

    ''' <summary>
    ''' Action codes: 1 sets P_Unit to 1 (published), 2 sets it to 2 (withdrawn), 3 deletes a
    ''' product, 4 and 41 raise or lower a category's MC_OrderBy, 5 deletes a category, and 6 flags
    ''' a product as recommended.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strpage, iStatus
        strpage = IsNull(Request.QueryString("page"), 1)
        ' Val turns a missing or non-numeric Action into 0, which falls to Case Else; a value such
        ' as "4x" becomes 4.
        iStatus = Val(IsNull(Request.QueryString("Action"), "0"))
        Select Case iStatus
            Case 1 '上架
                Rest(strpage)
            Case 2 '下架
                UnRest(strpage)
            Case 3 '删除
                Del(strpage)
            Case 4 '上移
                up()
            Case 41 '下移
                down()
            Case 5 '删除分类
                cDel(strpage)
            Case 6 '推荐产品
                setflash(strpage)
            Case Else
                ' Unknown codes write a message and end the response, so no handler runs.
                Response.Write("参数错误!")
                Response.End()
        End Select
    End Sub
    '上架产品
    Public Sub Rest(ByVal page)
        Dim ID, rs
        ' A missing or non-numeric Id becomes 0 and is treated as not found; "12abc" becomes 12.
        ID = Val(IsNull(Request.QueryString("Id"), 0))
        If ID = 0 Then
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
            Exit Sub
        End If
        ' Filtering by P_Userid as well as Id means another member's product gives an empty
        ' recordset and the not-found alert; the dynamic pessimistic cursor lets the row be edited
        ' in place.
        rs = DBMS.Execute("Select P_Unit,id From Asean_Productscn Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & ID, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        If Not rs.Eof Then
            rs("P_Unit").Value = 1
            rs.Update()
            Call ShowAlertMessage("您的产品信息已发布成功。", "User_products_list.aspx?page=" & page & "", True)
        Else
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
        End If
        rs.Close()
        rs = Nothing

    End Sub
    '下架产品
    Public Sub UnRest(ByVal page)
        Dim ID, rs
        ID = Val(IsNull(Request.QueryString("Id"), 0))
        If ID = 0 Then
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
            Exit Sub
        End If
        rs = DBMS.Execute("Select P_Unit,id From Asean_Productscn Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & ID, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        If Not rs.Eof Then
            ' Same steps as Rest; only the stored value and the message differ.
            rs("P_Unit").Value = 2
            rs.Update()
            Call ShowAlertMessage("您选择的产品已从网上撤回!", "User_products_list.aspx?page=" & page & "", True)
        Else
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
        End If
        rs.Close()
        rs = Nothing

    End Sub

    ''' <summary>
    ''' Deletes one owned product: loads it, adjusts the member's Asean_jifeng row, then removes the
    ''' detail page, clears the picture link and deletes the record.
    ''' </summary>
    Public Sub Del(ByVal page)
        Dim rs, ID, rs2
        ID = Val(IsNull(Request.QueryString("Id"), 0))
        If ID = 0 Then
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
            Exit Sub
        End If
        rs = DBMS.Execute("Select id,P_Pic From Asean_Productscn Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & ID, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        '---判断是否购买积分---
        rs2 = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockPessimistic)
        ' With no Asean_jifeng row for the member, one is added with a one-day window from now and
        ' the client IP; otherwise D_num drops by one, e.g. 5 becomes 4. This runs before the
        ' product's existence is checked, so it happens even when the Id is not found.
        If rs2.eof Then
            rs2.addnew()
            rs2("D_userid").value = CookieUserID
            rs2("D_starttime").value = Now()
            rs2("D_endtime").value = Now().AddDays(1)
            rs2("D_ip").value = Request.ServerVariables("REMOTE_ADDR")
            rs2.update()
        Else
            rs2("D_num").value = rs2("D_num").value - 1
            rs2.update()
            rs2.close()
            rs2 = Nothing
        End If
        If Not rs.Eof Then
            ' The page removal and UpPic run before rs.Delete, while P_Pic can still be read from
            ' the row.
            MakeHtml.DeleteHtmlPage("Products", "detail", ID, Nothing)
            UpPic(rs("P_Pic").value)
            rs.Delete()
            Call ShowAlertMessage("您选择的产品删除成功!", "User_products_list.aspx?page=" & page & "", True)
        Else
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
        End If
        rs.Close()
        rs = Nothing
    End Sub
    '操作图片
    Public Sub UpPic(ByVal FileName)
        ' An empty file name skips the update; On Error Resume Next makes a failed update reach
        ' the Err check instead of throwing.
        If FileName <> "" Then
            On Error Resume Next
            ' Sets P_LikeTo to 0 on every Asean_memberpic row with this file name.
            Call DBMS.Execute("Update Asean_memberpic Set P_LikeTo=0 Where P_Filename='" & FileName & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            If Err.Number <> 0 Then Call ShowErrorMessage("对不起！程序在写入图片库的过程中发生了错误！|请与管理员联系！|")
        End If
    End Sub
    '上移
    Public Sub up()
        Dim rs, ID
        ID = Val(IsNull(Request.QueryString("Id"), 0))
        If ID = 0 Then
            Call ShowAlertMessage("找不到相应记录！", "User_products_Class.aspx", True)
            Exit Sub
        End If
        rs = DBMS.Execute("Select * From Asean_MemberClass Where Mc_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & ID, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        If Not rs.Eof Then
            ' up adds 1 to MC_OrderBy and down subtracts 1, e.g. 3 becomes 4 here or 2 in down.
            rs("MC_OrderBy").Value = CLng(rs("MC_OrderBy").Value) + 1
            rs.Update()
        End If
        rs.Close()
        rs = Nothing
        ' The redirect runs whether or not the row was found, so a missing category shows no
        ' message.
        Response.Redirect("User_products_Class.aspx")
    End Sub
    '下移
    Public Sub down()
        Dim rs, ID
        ID = Val(IsNull(Request.QueryString("Id"), 0))
        If ID = 0 Then
            Call ShowAlertMessage("找不到相应记录！", "User_products_Class.aspx", True)
            Exit Sub
        End If
        rs = DBMS.Execute("Select * From Asean_MemberClass Where Mc_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & ID, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        If Not rs.Eof Then
            rs("MC_OrderBy").Value = CLng(rs("MC_OrderBy").Value) - 1
            rs.Update()
        End If
        rs.Close()
        rs = Nothing
        Response.Redirect("User_products_Class.aspx")
    End Sub
    Public Sub cDel(ByVal page)
        Dim rs, ID
        ID = Val(IsNull(Request.QueryString("Id"), 0))
        If ID = 0 Then
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
            Exit Sub
        End If
        rs = DBMS.Execute("Select id From Asean_MemberClass Where Mc_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & ID, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic)
        If Not rs.Eof Then
            ' The member's products in this category get P_MyClassID 0 before the category row is
            ' deleted, so none keep pointing at the removed id.
            DBMS.Execute("Update Asean_Productscn Set P_MyClassID=0 Where P_Userid='" & Replace(CookieUserID, "'", "''") & "' And P_MyClassID=" & ID, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            rs.Delete()
            Call ShowAlertMessage("分类删除成功，该分类下的所有产品已转移至未分类！", "User_products_Class.aspx", True)
        Else
            ' A missing category returns to the product list, while success goes to the category
            ' page.
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & page & "", True)
        End If
        rs.Close()
        rs = Nothing
    End Sub
    '设为推荐
    Public Sub setflash(ByVal strpage)
        Dim rs, ID, strUserid
        ID = Val(IsNull(Request.QueryString("Id"), 0))
        If ID = 0 Then
            Call ShowAlertMessage("找不到相应记录！", "User_products_list.aspx?page=" & strpage & "", True)
            Exit Sub
        End If
        ' The owner is looked up by Id alone; that owner's M_Habitus value decides whether
        ' P_mb_tj_sum checks the quota, and that check may end the response before the update
        ' below.
        strUserid = DBMS.ExecScalar("select P_userid from Asean_Productscn where id=" & ID & "")
        rs = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & strUserid & "'")
        If rs > 0 Then
            Call P_mb_tj_sum(rs)
        End If

        ' The flag update is limited to CookieUserID's rows; the success alert follows whatever
        ' number of rows changed.
        DBMS.ExecNonQuery("update Asean_Productscn set P_mb_tj=1 where P_userid='" & Replace(CookieUserID, "'", "''") & "' and id=" & ID & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' Rebuilds the member's product XML after the recommended flag changes.
        AppFun.CreateMemberProductXML(CookieUserID)
        Call ShowAlertMessage("设置成功！", "User_products_list.aspx?page=" & strpage & "", True)
    End Sub
    Public Sub P_mb_tj_sum(ByVal Strsum)
        Dim rs
        ' Counts the member's products already flagged with P_mb_tj=1, including this one if it
        ' was flagged before.
        rs = DBMS.ExecScalar("select count(id) from Asean_Productscn Where P_userid='" & Replace(CookieUserID, "'", "''") & "' and P_mb_tj=1")
        ' A Strsum of 11 caps at 12 and 6 caps at 8; other values have no cap here. With 6 and a
        ' count of 8, the script alerts, goes back in history and ends the response, so setflash
        ' never reaches its update.
        If Strsum = 11 AndAlso rs >= 12 Then
            Response.Write("<script language='javascript'>alert(""对不起，您推荐的产品数量已经超过12个了."");history.go(-1);</script>")
            Response.End()
        ElseIf Strsum = 6 AndAlso rs >= 8 Then
            Response.Write("<script language='javascript'>alert(""对不起，您推荐的产品数量已经超过8个了."");history.go(-1);</script>")
            Response.End()
        End If
    End Sub
    Protected Sub Page_Loaded()
        ' Closes the DBMS connection that every handler above uses.
        Call DBMS.Close()
    End Sub

End Class
