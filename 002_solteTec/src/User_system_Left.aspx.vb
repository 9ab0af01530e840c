''' <summary>
''' Loads two recordsets into fields for the page markup, both keyed by the member ID in the login
''' cookie: rs_power holds the member's Asean_Company row left-joined to the Asean_Member row with
''' the same user ID, and jRs holds that member's Asean_jifeng rows. GetMemberType reads M_Habitus
''' from rs_power, so it relies on Page_Load having run with a cookie user. Page_Loaded closes the
''' shared DBMS connection.
''' </summary>
Public Class user_User_system_Left
    Inherits MemberLoginPage
    Protected WithEvents version As System.Web.UI.HtmlControls.HtmlTableCell
    Protected rs_power, jRs As Object

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not AppFun.IsNull(AppConst.CookieUserID) Then
            rs_power = DBMS.Execute("select Asean_Company.id,Asean_Company.C_userid,Asean_Member.M_userid,Asean_Member.M_Habitus from Asean_Company left join Asean_member on (Asean_Member.M_userid=Asean_Company.C_userid) where Asean_Company.C_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            jRs = DBMS.Execute("select * from Asean_jifeng where D_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        End If
    End Sub
    Protected Function GetMemberType()
        Return AppFun.GetMemberTypeName(CInt(rs_power("M_Habitus").Value))
    End Function
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
    Protected Overrides ReadOnly Property CheckConfirm() As Boolean
        Get
            Return False
        End Get
    End Property
End Class
