''' <summary>
''' Applies one state change to an Asean_info row chosen by the "action" value, then shows an alert
''' and returns to the info management list through AppFun.ShowAlertMessage. shenghe, tuijian and
''' hot set I_unit to 1, 2 and 3. cshenghe sets I_unit to 0, while ctuijian and chot both reset it
''' to 1. paixu sets I_paixu to 5 and cancel sets it to 0. An unmatched or missing action changes
''' nothing.
''' </summary>
Public Class Admin_Info_manage_update
    Inherits AdminPurviewPage

    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Info"
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim action = Request("action")
        Select Case action
            Case "shenghe"
                shenghe
            Case "cshenghe"
                cshenghe
            Case "tuijian"
                tuijian
            Case "ctuijian"
                ctuijian
            Case "hot"
                hot
            Case "chot"
                chot
            Case "paixu"
                paixu
            Case "cancel"
                cancel
        End Select
    End Sub
    
    Sub shenghe
        Dim id = Request("id")
    	' Every handler passes the id through Val and CLng, so a missing or text id becomes 0
    	' rather than throwing.
    	DBMS.Execute("update Asean_info Set I_unit=1 where id=" & CLng(Val(id)), 1, 1)
    	AppFun.ShowAlertMessage("商机审核成功", "Info_manage.aspx", true)
    End Sub
    
    sub cshenghe
        Dim id = Request("id")
    	DBMS.Execute("update Asean_info Set I_unit=0 where id=" & CLng(Val(id)), 1, 1)
    	AppFun.ShowAlertMessage("取消审核成功", "Info_manage.aspx", true)
    end sub
    
    Sub tuijian
        Dim id = Request("id")
    	DBMS.Execute("update Asean_info Set I_unit=2 where id=" & CLng(Val(id)), 1, 1)
    	AppFun.ShowAlertMessage("商机推荐成功", "Info_manage.aspx", true)
    End Sub

    Sub ctuijian
        Dim id = Request("id")
    	' Cancelling a recommendation returns I_unit to 1, the value shenghe sets, not to 0.
    	DBMS.Execute("update Asean_info Set I_unit=1 where id=" & CLng(Val(id)), 1, 1)
    	AppFun.ShowAlertMessage("成功取消推荐", "Info_manage.aspx", true)
    End Sub


    Sub hot
        Dim id = Request("id")
    	DBMS.Execute("update Asean_info Set I_unit=3 where id=" & CLng(Val(id)), 1, 1)
    	AppFun.ShowAlertMessage("热点商机推荐成功", "Info_manage.aspx", true)
    End Sub
    
    sub chot
        Dim id = Request("id")
    	' As with ctuijian, the row drops back to state 1 rather than to 0.
    	DBMS.Execute("update Asean_info Set I_unit=1 where id=" & CLng(Val(id)), 1, 1)
    	AppFun.ShowAlertMessage("成功取消热点商机", "Info_manage.aspx", true)
    end sub
    
    sub paixu
        Dim id = Request("id")
    	DBMS.Execute("update Asean_info Set I_paixu=5 where id=" & CLng(Val(id)), 1, 1)
    	' Only this action returns to the list with I_paixu=1 in its query string.
    	AppFun.ShowAlertMessage("设置成功", "info_manage.aspx?I_paixu=1", true)
    end sub
    
    sub cancel
        Dim id = Request("id")
    	' Resetting to 0 undoes the value 5 written by paixu.
    	DBMS.Execute("update Asean_info Set I_paixu=0 where id=" & CLng(Val(id)), 1, 1)
    	AppFun.ShowAlertMessage("设置成功", "info_manage.aspx", true)
    end sub
    
    Protected Sub Page_Loaded()
        ' No recordset is opened in this page, so only the connection needs closing.
        DBMS.close
    End Sub

End Class
