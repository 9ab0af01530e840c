' Admin list of starred companies that also deletes entries. Page_Load removes star rows posted in
' nid, and when the query string has id it hands off to del, which removes whole company accounts
' and redirects before any listing is built. Otherwise it opens one paged keyset query in rs,
' narrowed by keyword or approval state, which GetCompanyUrl and Page_Loaded use afterwards.
Option Strict Off
Option Explicit On

Imports System.Web.UI
Imports ADODB

Public Class Admin_Company_star
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Listing recordset shared by Page_Load, GetCompanyUrl and Page_Loaded, which stays open
    ''' between them.
    ''' </summary>
    Protected rs As Recordset
    ''' <summary>
    ''' tjtype stays empty unless tj is 1 or 0 and no keyword was posted.
    ''' </summary>
    Protected LngPage, tjtype
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            PurviewLevel = "Company"
        End Get
    End Property
    
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Request.Form("nid") <> "" Then
            Dim nids() As String = Split(Request.Form("nid"), ",")
            For n As Integer = 0 To UBound(nids)
                ' Val turns each piece into a number before it enters the IN list, so nid "5,abc,
                ' 7" becomes "5,0,7".
                nids(n) = CStr(Val(nids(n)))
            Next
            DBMS.ExecNonQuery("DELETE FROM asean_star WHERE star_id IN (" & Join(nids, ",") & ")", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        End If
        Dim id
            id = Request.QueryString("id")
             ' del ends in Response.Redirect, which stops the request, so a delete call never
             ' reaches the listing below.
             If id <> "" Then
                Call del()
             End If

        Dim SelectSql
        ' The subquery pulls M_Habitus for each company's user for GetCompanyUrl, and only
        ' companies with a matching star row appear.
        SelectSql = "select *, M_Habitus = (SELECT M_Habitus FROM Asean_Member where M_userid = c_userid) FROM asean_company, asean_star WHERE C_userid=star_userid"
       
        ' A posted keyword wins over the tj filter, and the two are never combined.
        If Request.Form("keyword") <> "" Then
            SelectSql = SelectSql & " and c_name like '%" & Replace(Request.Form("keyword"), "'", "''") & "%'"
        Else
            If Request.QueryString("tj") = "1" Then
                tjtype = "已审"
                SelectSql = SelectSql & " and star_pass = 1"
            ElseIf Request.QueryString("tj") = "0" Then
                tjtype = "未审"
                SelectSql = SelectSql & " and star_pass = 0"
            End If
        End If
        SelectSql = SelectSql & " order by id"
        rs = DBMS.Execute(SelectSql, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        LngPage = AppFun.IsNull(Request("page"), 1)
        rs.PageSize = AppConst.SiteListnum
        ' AbsolutePage is set only on a non-empty result, since an empty recordset has no page to
        ' move to.
        If Not rs.EOF Then rs.AbsolutePage = LngPage
    End Sub
  
      ''' <summary>
      ''' Builds the link from the row rs currently sits on, so it only means something while rs is
      ''' on a record.
      ''' </summary>
      Protected Function GetCompanyUrl()
    	GetCompanyUrl = AppFun.GetCompanyUrl(rs("M_Habitus").Value, rs("id").Value, rs("C_Userid").Value)
    End Function
    
    ''' <summary>
    ''' Deletes each company in the comma-separated id value along with rows in other tables owned
    ''' by its user id, so id "3,7" runs the loop twice.
    ''' </summary>
    Sub del()
        Dim id
            id = Request.QueryString("id")
         Dim a, sql, i
        a = Split(id, ",")
        For i = 0 To UBound(a)
           Dim tmp As Object
tmp = a(i)
            
            Dim cname
            
            ' The user id is read before the company row is deleted, because it can't be looked up
            ' afterwards, and CLng throws on a piece that isn't a number.
            cname = DBMS.ExecScalar("select C_userid from Asean_company where id=" & CLng(tmp))

            DBMS.ExecNonQuery("delete from Asean_company where id=" & tmp, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            ' With no user id found, only the company row is removed and the related tables stay
            ' untouched.
            If IsNothing(cname) OrElse IsDBNull(cname) OrElse CStr(cname) = "" Then Continue For
            cname = Replace(CStr(cname), "'", "''")
            DBMS.ExecNonQuery("delete from Asean_Member where M_userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from Asean_jifeng where D_userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from Asean_info where I_userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from Asean_Productscn where P_userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from Asean_conews where userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    DBMS.ExecNonQuery("delete from Asean_expo where userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
             DBMS.ExecNonQuery("delete from Asean_classad where username='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
             DBMS.ExecNonQuery("delete from Asean_bank where memberID='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from Asean_favorite where F_userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            DBMS.ExecNonQuery("delete from Asean_feedback where name='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
             DBMS.ExecNonQuery("delete from Asean_honor where H_userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
	        DBMS.ExecNonQuery("delete from Asean_works where uname='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        DBMS.ExecNonQuery("delete from Asean_Notepad where Userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        DBMS.ExecNonQuery("delete from Asean_OrderForm where UserName='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        DBMS.ExecNonQuery("delete from Asean_otherpicture where P_Userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        DBMS.ExecNonQuery("delete from Asean_sendmember where M_userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        DBMS.ExecNonQuery("delete from Asean_worksbox where reid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        DBMS.ExecNonQuery("delete from Asean_xunjia where userid='" & cname & "'", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)

        Next i


Response.Redirect("Company_star.aspx?tj=" & Request("tj") & "")
  End Sub
  
     ''' <summary>
     ''' Releases rs and the connection, and expects Page_Load to have opened rs.
     ''' </summary>
     Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
