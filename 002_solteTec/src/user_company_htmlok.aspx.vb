Imports ADODB
Public Class user_User_company_htmlOK
    Inherits MemberLoginPage
    Protected rsc
    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The left join brings in the member record for the company row so that M_Habitus can be
        ' read. Only the first row is checked.
        rsc = DBMS.Execute("select C_mb,C.id,M_Habitus,C_userid from Asean_Company C left join Asean_Member M on(C.c_userid=M.m_userid) where C.C_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' A M_Habitus value below 6 sends the member to the system error page.
        If rsc("M_Habitus").Value<6 Then
            Response.Redirect("User_system_error.aspx?action=system")
        End If
    End Sub
     Protected Sub Page_Loaded()
        rsc.close()
        rsc = nothing
        DBMS.Close()
    End Sub

End Class
