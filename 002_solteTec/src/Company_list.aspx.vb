Imports System.Data.OleDb
Public Class Admin_Company_list
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Current page of company rows joined to their member record; filled in Page_Load, read row by
    ''' row through GetCompanyUrl, and closed in Page_Loaded.
    ''' </summary>
    Protected rs
    ''' <summary>
    ''' tjtype holds the label for the selected recommendation filter; it stays Nothing for a tj
    ''' value with no matching branch, such as "3" or an absent parameter.
    ''' </summary>
    Protected LngPage, tjtype
    Protected tj
    ''' <summary>
    ''' Names the permission area checked by the AdminPurviewPage base class before an administrator
    ''' may open this page.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Company"
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Request looks through the query string, form and cookies for "tj"; the same raw value
        ' sets the label below and is used as the C_unit filter.
        tj = Request("tj")
        If tj = "0" Then
            tjtype = "全部企业"
        ElseIf tj = "1" Then
            tjtype = "网站首页推荐企业"
        ElseIf tj = "2" Then
            tjtype = "人才频道推荐企业"
        ElseIf tj = "4" Then
            tjtype = "商机频道推荐企业"
        ElseIf tj = "5" Then
            tjtype = "产品频道推荐企业"
        ElseIf tj = "6" Then
            tjtype = "企业大全推荐企业"
        ElseIf tj = "7" Then
            tjtype = "热门推荐企业"
        End If
        ' Deletion runs before the listing query, so companies removed by this request no longer
        ' appear on the page that is returned.
        Dim del1 = Request.QueryString("id")
        If Not AppFun.IsNull(del1) Then
            del()
        End If

        ' C_unit is matched as a substring, so tj="1" also matches a value like "15"; an empty tj
        ' gives like '%%', which matches every non-null C_unit. Quotes are doubled so they stay
        ' inside the literal. Rows are sorted by M_Habitus first, then newest company id.
        Dim sql = "select Aldano_Company.id,Aldano_Company.C_Name,Aldano_Company.C_Userid,Aldano_Company.C_tjunit,Aldano_Company.C_unit,Aldano_Company.C_ceo,Aldano_Member.M_userid,Aldano_Member.M_Habitus,Aldano_Member.M_password from Aldano_Company left join Aldano_Member on (Aldano_Company.C_Userid=Aldano_Member.M_Userid) where C_unit like '%" & Replace(tj & "", "'", "''") & "%' order by Aldano_Member.M_Habitus desc, Aldano_Company.id desc"
        ' Fetches one page of SiteListnum rows, with the page number taken from the "page"
        ' parameter (1 when absent) and Aldano_Company.id as the key column.
        rs = SqlRecordset.Get(sql, AppConst.SiteListnum, AppFun.IsNull(Request("page"), 1), "Aldano_Company.id")
    End Sub
    '获取企业URL地址
    Public Function GetCompanyUrl()
        Return AppFun.GetCompanyUrl(rs("M_Habitus").Value, rs("id").Value, rs("C_Userid").Value)
    End Function
    Sub del()
        ' Takes a comma-separated list such as "12,15"; each part goes through CLng, so a
        ' non-numeric part raises an error and stops the loop.
        Dim delIds = Request.QueryString("id")
        Dim dela
        dela = Split(delIds, ",")
        Dim i
        For i = 0 To UBound(dela)
            ' The owner's user id has to be read before the company row is deleted, because it is
            ' the only link to the member's data in the other tables.
            Dim username = DBMS.ExecScalar("select C_userid,ID from Aldano_company where id=" & CLng(dela(i)))
            Dim id = dela(i)
            username = Replace(username & "", "'", "''")
            DBMS.Execute("delete from Aldano_company where id=" & CLng(id), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            ' With no owner, only the company row and its generated detail page are removed, and
            ' the per-user tables are skipped.
            If username = "" Then MakeHtml.DeleteHtmlPage("Company", "detail", id, Nothing) : Continue For
            ' The same user id removes the member account and that user's rows in each related
            ' table, each matched on that table's own user column.
            DBMS.Execute("delete from Aldano_Member where M_userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_jifeng where D_userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_info where I_userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_Productscn where P_userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_conews where userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_expo where userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_classad where username='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_bank where memberID='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_favorite where F_userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_feedback where name='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_honor where H_userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_works where uname='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_Notepad where Userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_OrderForm where UserName='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_otherpicture where P_Userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_sendmember where M_userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_worksbox where reid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            DBMS.Execute("delete from Aldano_xunjia where userid='" & username & "'", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)

            ' Removes the generated static detail page once the database rows for that id are
            ' gone.
            MakeHtml.DeleteHtmlPage("Company", "detail", id, Nothing)
        Next
    End Sub
    ''' <summary>
    ''' Releases the page's recordset and then closes the shared database connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.close()
        rs = Nothing
        DBMS.Close()
    End Sub
End Class
