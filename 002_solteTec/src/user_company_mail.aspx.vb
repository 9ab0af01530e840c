''' <summary>
''' Lets a member change the email stored on their member record. When the posted send value is mod,
''' ModF writes the posted M_Email for the cookie user id through a local rs_power that hides the
''' field, then shows an alert. Page_Load then loads the member row joined with any company row and
''' exposes M_Habitus as Member_type. Page_Loaded closes that recordset and the connection, and
''' CheckConfirm returns False.
''' </summary>
Public Class user_user_company_mail
    Inherits MemberLoginPage
    Protected rs_power
    Protected Member_type

    Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim action = Me.Request.Form("send")
        If action = "mod" then
            ModF()
        End If
        rs_power = DBMS.Execute("select C.*,m.*,C.id as Cid from Asean_Member m left join Asean_Company c on(m.M_userid=c.C_userid) where m.M_userid='" & Replace(appConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Member_type = rs_power("M_Habitus").Value
    End Sub

    Sub ModF()
        Dim rs_power,SQL
        SQL="Select * From Asean_Member Where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'" 
        rs_power=DBMS.Execute(SQL, ADODB.CursorTypeEnum.adOpenKeyset , ADODB.LockTypeEnum.adLockOptimistic)
        rs_power("M_Email").Value=Request.Form("M_Email")
        rs_power.update()
        rs_power.close()
        rs_power=nothing
        AppFun.ShowAlertMessage("邮件邮件成功,点击返回用户中心！","User_system_main.aspx",true)
    End Sub

    Protected Sub Page_Loaded()
        rs_power.close()
        rs_power=Nothing
        DBMS.Close()
    End Sub

    Protected Overrides ReadOnly Property CheckConfirm as Boolean
        Get
            Return False
        End Get
    End Property
End Class
