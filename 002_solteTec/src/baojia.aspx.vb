''' <summary>
''' Loads one member's profile, left-joined with any matching company row, for the user id given in
''' the id request value. The result stays open in rs for the page to read, and Page_Loaded closes
''' it and the DBMS connection.
''' </summary>
Public Class SMS_userinfo
    Inherits solteTec.MemberSmsPage
    Protected rs As ADODB.Recordset

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim user
        user = Request("id")

        rs = DBMS.Execute("select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,M_qm,M_email,M_tel,M_old,M_zipcode,m_star,M_Adder,C_name,C_jobs,C_url,C_info from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where Asean_Member.M_userid='" & Replace(user, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Sub

    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
