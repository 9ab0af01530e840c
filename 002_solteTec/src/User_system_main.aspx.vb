''' <summary>
''' Builds the member home page. Page_Load first records the visit through SetLoginJifeng, then
''' reads M_Habitus, an AppraiseEntity for the user, C_unit and C_logo from Asean_Company, and
''' M_Fax, M_Zipcode and M_Combined from Asean_Member into fields for the markup. SetLoginJifeng
''' keeps one Asean_jifeng row per user as a visit tally. Page_Loaded closes the DBMS connection.
''' </summary>
Public Class user_User_system_main
    Inherits MemberLoginPage
    Protected C_unit, C_logo, M_Combined, M_Fax, M_Zipcode, Member_type As Object
    Protected Appraise As AppraiseEntity
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetLoginJifeng()
        Member_type = DBMS.ExecScalar("select M_Habitus from Asean_Member where M_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'")
        Appraise = New AppraiseEntity(AppConst.CookieUserID)


        Dim rs As Object = DBMS.Execute("Select C_unit,c_logo from Asean_Company where C_userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        C_unit = rs("C_unit").Value
        C_logo = rs("C_logo").Value
        rs.Close()

        rs = DBMS.Execute("Select M_Fax,M_Zipcode,M_Combined from Asean_Member where M_Userid='" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        M_Combined = rs("M_Combined").Value
        M_Fax = rs("M_Fax").Value
        M_Zipcode = rs("M_Zipcode").Value
        rs.Close()
        rs = Nothing
    End Sub
    Public Sub SetLoginJifeng()
        Dim rs As ADODB.Recordset
        rs = DBMS.Execute("select * from Asean_jifeng where D_userid = '" & Replace(AppConst.CookieUserID, "'", "''") & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockPessimistic)
        Dim isfirstMember As Integer
        ' BOF on a freshly opened recordset means the query returned no rows, so the user gets a
        ' new first-visit row with D_num 0 and D_hits 1.
        If rs.BOF = True AndAlso rs.BOF = True Then
            isfirstMember = 1
        Else
            isfirstMember = 0
        End If
        If isfirstMember <> 0 Then
            rs.AddNew()
            rs.Fields("D_userid").Value = AppConst.CookieUserID
            rs.Fields("D_num").Value = 0
            rs.Fields("D_starttime").Value = Now
            rs.Fields("D_endtime").Value = Date.Now.AddDays(1)
            rs.Fields("D_ip").Value = Request.UserHostAddress
            rs.Fields("D_hits").Value = 1
        Else
            Dim NowDay As Integer = Now.Day
            Dim StartDay As Date = Convert.ToDateTime(rs.Fields("D_starttime").Value)
            ' Days are compared by calendar date, so a visit at 23:59 followed by one at 00:01
            ' counts as a new day: D_num rises by one and D_starttime is reset. D_endtime is set
            ' only when the row is created.
            If Now.Date <> StartDay.Date Then
                rs.Fields("D_num").Value = rs.Fields("D_num").Value + 1
                rs.Fields("D_starttime").Value = Now
                ' D_hits counts every visit, and a null count is treated as 0, so it becomes 1.
                rs.Fields("D_hits").Value = AppFun.IsNull(rs.Fields("D_hits").Value, 0) + 1
            Else
                rs.Fields("D_hits").Value = AppFun.IsNull(rs.Fields("D_hits").Value, 0) + 1
            End If
        End If
        rs.Update()
        rs.Close()
        rs = Nothing

    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
