''' <summary>
''' Handles per-listing actions for the logged-in member, chosen by the numeric query parameter S: 1
''' deletes a listing, 2 republishes one for 30 days, 3 sets its I_Unit to 0, and 4 republishes the
''' member's expired listings whose I_Unit is 1. Every Asean_info query is filtered on I_Userid
''' matching CookieUserID, so a member can only reach their own rows. Each action reports through
''' ShowAlertMessage, pointing back at User_info_list.aspx with the original page number. Delete and
''' single republish also adjust D_num in the member's Asean_jifeng row, adding that row when none
''' exists.
''' </summary>
Public Class user_User_Info_action
    Inherits MemberLoginPage

    Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' page defaults to 1; S is concatenated with "" and passed through Val, so a missing or
        ' non-numeric value becomes 0 and no case runs.
        Dim page = IsNull(Request.QueryString("page"), 1), _Action As Object = Request.QueryString("S")
        Select Case Val(_Action & "")
            Case 1
                Del(page)
            Case 2
                Rest(page)
            Case 3
                Hind(page)
            Case 4
                RestElapse(page)
        End Select
    End Sub

    Sub Del(page)
        ' Id defaults to 0 here, so a missing Id falls into the not-found branch below.
        Dim _Id = IsNull(Request.QueryString("Id"), 0), RS, j, JFRS
        If _Id = 0 Then
            ShowAlertMessage("找不到相应记录！", "User_info_list.aspx?page=" & page & "", True)
        Else
            ' Quotes in the cookie value are doubled before embedding, and Id goes through Val, so
            ' non-numeric text becomes 0; j receives I_JzTime only when the listing exists.
            RS = DBMS.Execute("Select id,I_JzTime From Asean_info Where I_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & Val(_Id), 2, 2)
            If Not RS.Eof Then j = RS("I_JzTime").Value
            JFRS = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CookieUserID, "'", "''") & "'", 1, 2)
            If JFRS.eof Then
                JFRS.addnew()
                JFRS("D_userid").Value = CookieUserID
                JFRS("D_num").Value = JFRS("D_num").Value + 1
                JFRS("D_starttime").Value = Now()
                JFRS("D_endtime").Value = DateTime.Now.AddDays(1)
                JFRS("D_ip").Value = Request.ServerVariables("REMOTE_ADDR")
                JFRS.update()
                JFRS.close
                JFRS = Nothing
            Else
                ' A listing whose end time is still ahead lowers D_num by one, e.g. from 5 to 4,
                ' while an already expired one writes D_num back unchanged.
                If Now() <= j Then
                    JFRS("D_num").Value = JFRS("D_num").Value - 1
                    JFRS.update()
                    JFRS.close
                    JFRS = Nothing
                Else
                    JFRS("D_num").Value = JFRS("D_num").Value
                    JFRS.update()
                    JFRS.close
                    JFRS = Nothing
                End If
            End If


            ' The generated detail page is removed before the row itself is deleted through the
            ' open recordset.
            If Not RS.Eof Then
                MakeHtml.DeleteHtmlPage("Info", "detail", _Id, Nothing)
                RS.Delete()
                ShowAlertMessage("记录删除成功！", "User_info_list.aspx?page=" & page & "", True)
            Else
                ShowAlertMessage("找不到相应记录！", "User_info_list.aspx?page=" & page & "", True)
            End If
            RS.Close() : RS = Nothing
        End If
    End Sub

    Sub Rest(page)
        Dim _Id = IsNull(Request.QueryString("Id"), 1), RS, _EndTime, JFRS
        If _Id = 0 Then
            ShowAlertMessage("找不到相应记录！", "User_info_list.aspx?page=" & page & "", True)
        Else
            RS = DBMS.Execute("Select I_Unit,I_FbTime,I_JzTime From Asean_info Where I_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & Val(_Id), 2, 2)
            If Not RS.Eof Then
                ' The listing restarts today and ends today plus 30 days; this end date is also
                ' shown in the confirmation message.
                _EndTime = DateAdd("D", 30, Date.Today())
                RS("I_FbTime").Value = Date.Today()
                RS("I_JzTime").Value = _EndTime
                RS.Update()
                RS.Close() : RS = Nothing
                ShowAlertMessage("您的供求商机已重发成功,截止时间是：" & _EndTime & "。\n经过我们的审核后您的信息将正式对外公布，请稍等!", "User_info_list.aspx?page=" & page & "", True)
            Else
                RS.Close() : RS = Nothing
                ShowAlertMessage("找不到相应记录！", "User_info_list.aspx?page=" & page & "", True)
                Exit Sub
            End If

            ' Reached only when the listing was found, since the not-found branch exits first;
            ' republishing raises D_num by one, unlike deletion, which may lower it.
            JFRS = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(CookieUserID, "'", "''") & "'", 1, 2)
            If JFRS.eof Then
                JFRS.addnew()
                JFRS("D_userid").Value = CookieUserID
                JFRS("D_num").Value = JFRS("D_num").Value + 1
                JFRS("D_starttime").Value = Now()
                JFRS("D_endtime").Value = DateTime.Now.AddDays(1)
                JFRS("D_ip").Value = Request.ServerVariables("REMOTE_ADDR")
                JFRS.update()
                JFRS.close
                JFRS = Nothing
            Else
                JFRS("D_num").Value = JFRS("D_num").Value + 1
                JFRS.update()
                JFRS.close
                JFRS = Nothing
            End If
        End If
    End Sub

    Sub Hind(page)
        Dim _Id = IsNull(Request.QueryString("Id"), 1), RS
        If _Id = 0 Then
            ShowAlertMessage("找不到相应记录！", "User_info_list.aspx?page=" & page & "", True)
        Else
            RS = DBMS.Execute("Select I_Unit From Asean_info Where I_Userid='" & Replace(CookieUserID, "'", "''") & "' And Id=" & Val(_Id), 1, 2)
            If Not RS.Eof Then
                ' Setting I_Unit to 0 also keeps this listing out of RestElapse, which selects
                ' only I_Unit=1.
                RS("I_Unit").Value = 0
                RS.Update()
                RS.Close() : RS = Nothing
                ShowAlertMessage("您的商机已撤下！", "User_info_list.aspx?page=" & page & "", True)
            Else
                ShowAlertMessage("找不到相应记录！", "User_info_list.aspx?page=" & page & "", True)
            End If
        End If

    End Sub

    Sub RestElapse(page)
        Dim RS, Num
        ' Compares I_JzTime against the database server's clock via GetDate, not the web server's;
        ' Num counts the rows visited and is reported in the alert.
        RS = DBMS.Execute("Select ID, I_Unit,I_FbTime,I_JzTime From Asean_info Where I_JzTime<=GetDate() And I_Userid='" & Replace(CookieUserID, "'", "''") & "' and I_Unit=1", 1, 2)
        Num = 0
        Do While Not RS.Eof
            RS("I_FbTime").Value = Date.Today()
            RS("I_JzTime").Value = DateAdd("D", 30, Date.Today())
            Num = Num + 1
            RS.MoveNext()
        Loop : RS.Close() : RS = Nothing
        ShowAlertMessage("共重发了 " & Num & " 条已过期的商机！", "User_info_list.aspx?page=" & page & "", True)

    End Sub

    '页面关闭
    Protected Sub Page_Loaded()
        ' Closes the DBMS connection shared by all four actions.
        DBMS.Close()
    End Sub
End Class
