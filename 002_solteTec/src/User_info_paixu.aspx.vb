Imports adodb
Public Class user_User_info_paixu
    Inherits MemberLoginPage

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim action As String
        action = Request("action")
        ' Request reads the query string or the form, and any action other than these two leaves
        ' the page doing nothing.
        Select Case action
            Case "paixu"
                paixu
            case "cancel"
                cancel
        End Select
    End Sub

    Sub paixu()
        ' Check writes an alert and ends the response when a limit is hit, so the update below
        ' runs only after both checks pass.
        Check
        ' I_paixu 5 marks a recommended record, and the I_userid filter limits the change to the
        ' caller's own record.
        ExecNonQuery("update Asean_info Set I_paixu=5 where I_userid='" & Replace(CookieUserID, "'", "''") & "' and id=" & Val(request("id")))
        ShowAlertMessage("商机推荐设置成功", "User_info_list.aspx")
    End Sub
    ''' <summary>
    ''' Cancelling skips Check, since resetting I_paixu to 0 can never exceed a limit.
    ''' </summary>
    Sub cancel()
        ExecNonQuery("update Asean_info Set I_paixu=0 where I_userid='" & Replace(CookieUserID, "'", "''") & "' and id=" & Val(request("id")))
        ShowAlertMessage("商机推荐取消成功", "User_info_list.aspx")
    End Sub


    Sub Check()
        Dim num, m_num, rs, habitus, scid
        scid = request("scid")
        ' Any recommended record of this user in the same small class blocks another
        ' recommendation in that class.
        Dim id = ExecScalar("select count(id) as s_id from Asean_info where I_userid='" & Replace(CookieUserID, "'", "''") & "'" & " and I_SmallClassId=" & Val(scid) & " and I_paixu=5")
        if id >= 1 then
            response.Write("<script language=javascript>alert(""不能重复推荐同一行业的信息.详细信息请查看帮助文档!"");history.go(-1);</script>")
            response.End()
        end if
        m_num = ExecScalar("select count(Id) as I_id from Asean_info where I_userid='" & Replace(CookieUserID, "'", "''") & "' and I_paixu=5")
        rs = ExecScalar("select M_Habitus,id from Asean_Member where M_userid='" & Replace(CookieUserID, "'", "''") & "'")
        habitus = 0
        ' Member levels 3, 6 and 11 give limits -1, 2 and 4, and any other level gives 0.
        select case rs
            case 3
            habitus = -1
            case 6
            habitus = 2
            case 11
            habitus = 4

        end select
        ' m_num counts recommendations before this one is added. For example, at level 6 with
        ' three already recommended, 3 > 2 rejects, and the alert shows 3 after the remap from 2.
        ' Levels outside the three cases keep limit 0, so the alert shows 0.
        if m_num>habitus then
            select case habitus
                case -1
                habitus = 0
                case 2
                habitus = 3
                case 4
                habitus = 5
            end select
            response.Write("<script language=javascript>alert(""您只能推荐" & habitus & "条信息.详细信息请查看帮助文档!"");history.go(-1);</script>")
            response.End()
        end if
    End Sub
    Protected Sub page_loaded()
        Close
    End Sub

End Class
