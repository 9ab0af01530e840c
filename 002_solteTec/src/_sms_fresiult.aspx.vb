Imports ADODB
Imports solteTec.DBMS, solteTec.AppFun

''' <summary>
''' Runs a member search chosen by the find parameter and opens the result as a recordset paged 15
''' rows at a time. It keeps the search criteria in url, and Page_Loaded closes rs afterwards.
''' </summary>
Public Class SMS_fresiult
    Inherits MemberSmsPage

    ''' <summary>
    ''' Rows per page; with 40 matches the recordset has 3 pages, the last holding 10 rows.
    ''' </summary>
    Const MaxPerPage = 15
    Protected rs As Recordset
    ''' <summary>
    ''' Query string reproducing the chosen mode and criteria, without a page number.
    ''' </summary>
    Protected url
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim find = IsNull(Request("find"), 1)
        Dim sqlstr As Object = ""
        ' Mode 1 lists online members, mode 2 looks up by user id, email or company name, and mode
        ' 3 filters online members by type, sex and location; any other value leaves sqlstr empty
        ' when it reaches Execute.
        Select Case find
            Case 1
                sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_online=1"
                url = "find=1"
            Case 2
                Dim fnmb, mail, cname
                fnmb = Request("M_userid")
                mail = Request("M_email")
                cname = Request("cname")
                ' Exactly one non-empty field gives a single equality test; any other mix falls to
                ' the OR query, where a missing parameter counts as an empty string.
                If fnmb <> "" And mail = "" And cname = "" Then
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_userid='" & SqlText(fnmb) & "'"
                    url = "find=2&M_userid=" & fnmb
                ElseIf fnmb = "" And mail <> "" And cname = "" Then
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_email='" & SqlText(mail) & "'"
                    url = "find=2&M_email=" & mail
                ElseIf fnmb = "" And mail = "" And cname <> "" Then
                    ' Substring match on the joined company name; members with no Asean_Company
                    ' row have a NULL C_name and never match.
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where C_name like '%" & SqlText(cname) & "%'"
                    url = "find=2&cname=" & cname
                Else
                    ' Example: M_userid=abc and cname=x give (M_userid='abc' or M_email='' or
                    ' C_name like '%x%'); the company test is left out when cname is empty.
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where (M_userid='" & SqlText(fnmb) & "' or M_email='" & SqlText(mail) & "'" & IIf(cname = "", "", " or C_name like '%" & SqlText(cname) & "%'") & ")"
                    url = "find=2&M_userid=" & fnmb & "&M_email=" & mail & "&cname=" & cname
                End If
            Case 3
                Dim nmb, sex, prov, city
                nmb = Request("M_usertype")
                sex = Request("M_sex")
                prov = Request("prov")
                city = Request("city")
                ' Type alone, sex alone, province alone, or province with city get a direct
                ' filter; every mode-3 query also requires M_online=1.
                If nmb <> "" And sex = "" And prov = "" And city = "" Then
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_usertype='" & SqlText(nmb) & "' and M_online=1"
                    url = "find=3&M_usertype=" & nmb
                ElseIf nmb = "" And sex <> "" And prov = "" And city = "" Then
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_sex='" & SqlText(sex) & "' and M_online=1"
                    url = "find=3&M_sex=" & sex
                ElseIf nmb = "" And sex = "" And prov <> "" And city = "" Then
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_Province='" & SqlText(prov) & "' and M_online=1"
                    url = "find=3&prov=" & prov
                ElseIf nmb = "" And sex = "" And prov <> "" And city <> "" Then
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where M_Province='" & SqlText(prov) & "' and M_City='" & SqlText(city) & "' and M_online=1"
                    url = "find=3&prov=" & prov & "&city=" & city
                Else
                    ' Here M_City must equal city exactly, so sex=1 with no city matches only
                    ' members whose M_City is an empty string.
                    sqlstr = "select M_userid,M_name,M_face,M_Province,M_City,M_old,M_sex,M_online,C_name from Asean_Member left join Asean_Company on(Asean_Member.M_userid=Asean_Company.C_userid) where (M_usertype='" & SqlText(nmb) & "' or M_sex='" & SqlText(sex) & "' or M_Province='" & SqlText(prov) & "') and M_City='" & SqlText(city) & "' and M_online=1"
                    url = "find=3&M_usertype=" & nmb & "&M_sex=" & sex & "&prov=" & prov & "&city=" & city
                End If
        End Select
        rs = Execute(sqlstr, 1, 1)
        rs.Pagesize = MaxPerPage
        ' AbsolutePage is set only when there are rows; page=3 moves to the 31st record.
        If Not rs.eof Then
            rs.AbsolutePage = IsNull(Request("page"), 1)
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value stays inside its SQL literal, e.g. O'Neil becomes O''Neil;
    ''' Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        If value Is Nothing Then Return ""
        Return CStr(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Closes and clears rs before the inherited Close, so rs must already have been opened by
    ''' Page_Load.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        Close()
    End Sub

End Class
