Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.xml
Imports System.IO

''' <summary>
''' Admin list of Asean_info rows with batch actions. A send value in the query string runs one
''' action on the ids posted in the form and then redirects to info_manage.aspx. Otherwise Page_Load
''' builds a filtered, paged listing that the markup walks through rs, calling CheckHtml on each
''' row.
''' </summary>
Public Class Admin_Info_MakeHtml
    Inherits AdminPurviewPage
    ''' <summary>
    ''' rs holds the current page of listing rows and stays open until Page_Loaded closes it; the
    ''' other fields keep the request's filter values for the markup.
    ''' </summary>
    Protected rs, keyword, I_type, I_unit, I_paixu, last, LngPage
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Info"
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim send
        send = request.QueryString("send")
        ' Each batch action ends in Response.Redirect, which by default ends the request, so when
        ' send names an action the listing below is never built; an unknown send value falls
        ' through to the listing.
        If send <> "" Then
            Select Case send
                Case "delall"
                    delall()
                Case "shenheall"
                    shenheall()
                Case "cshenheall"
                    cshenheall()
                Case "tuijianall"
                    tuijianall()
                Case "hotall"
                    hotall()
            End Select
        End If
        I_unit = Request("I_unit")
        I_paixu = request("I_paixu")
        last = request("last")
        I_type = request("I_type")

        keyword = Trim(Request("keyword"))

        Dim sql
        ' Rows with I_unit 0 are always left out, so rows set to 0 by cshenheall drop out of this
        ' list.
        sql = "select * from Asean_info where I_unit<>0"
        ' When InfoDQTime is False, only rows whose I_JzTime is now or later are listed.
        If AppConst.InfoDQTime = False Then
            sql = sql & " and I_JzTime>=GetDate()"
        End If
        ' Rows with a zero I_paixu are excluded only when I_paixu is 1; any other value leaves
        ' this filter off.
        If I_paixu = 1 Then
            sql = sql & " and I_paixu<>0"
        End If
        ' Single quotes are doubled before the keyword goes into both LIKE patterns, so O'Neil is
        ' sent as O''Neil and can match either the title or the user id.
        If keyword <> "" Then
            sql = sql & " and (I_title like '%" & Replace(keyword, "'", "''") & "%' or I_userid like '%" & Replace(keyword, "'", "''") & "%')"
        End If
        ' Val reads leading digits, so an I_type of 12abc filters on 12 and abc filters on 0.
        If I_type <> "" Then
            sql = sql & " and I_type=" & CLng(Val(I_type))
        End If
        sql = sql & " order by id desc"
        ' Passes the page size from AppConst.SiteListnum, the requested page (1 when absent) and
        ' the id column to SqlRecordset.Get.
        rs = SqlRecordset.Get(sql, AppConst.SiteListnum, AppFun.IsNull(Request("page"), 1), "id")
    End Sub

    ''' <summary>
    ''' Reads the row rs is positioned on, so it only makes sense while the markup iterates the
    ''' listing. The file name from MakeHtml.GetDetailHtml is looked up under the site's Info
    ''' folder: an existing file gives a regenerate link, a missing one gives a red first-time link.
    ''' Both links go to Admin_MakeHtml.aspx with the id and both class ids.
    ''' </summary>
    Protected Function CheckHtml()
        Dim id As Integer, filepath As String, htmlstr As String
        id = CInt(rs("id").Value)
        htmlstr = MakeHtml.GetDetailHtml(id, Nothing)
        filepath = System.IO.Path.Combine(AppConst.SiteRootPath, "Info/" & htmlstr)

        If System.IO.File.Exists(filepath) = True Then
            Return String.Format("<a href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}&bcid={2}&scid={3}' title='重新生成该商机'>重新生成</a>", "info", id, rs("I_bigclassid").Value, rs("I_smallclassid").Value)
        Else
            Return String.Format("<a style='color:red' href='Admin_MakeHtml.aspx?action=1&channel={0}&id={1}&bcid={2}&scid={3}' title='首次生成该商机'>首次生成</a>", "info", id, rs("I_bigclassid").Value, rs("I_smallclassid").Value)
        End If
    End Function

    Sub delall()
        Dim id, n, idch
        Dim I_type, page, keyword, M_user
        I_type = Request.Form("I_type")     '获得上次留下的表单信息
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")        '获得本次提交的表单信息
        ' Appending an empty string turns a missing id into empty text, and RemoveEmptyEntries
        ' drops blanks. So 3,,7, yields 3 and 7, and no ids yields an empty array whose upper
        ' bound of -1 skips the loop.
        idch = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For n = 0 To UBound(idch)
            ' Each id goes through CLng, so a non-numeric part raises an error; the row is deleted
            ' first, then its generated detail page.
            DBMS.Execute("delete from Asean_info where id=" & CLng(idch(n)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            MakeHtml.DeleteHtmlPage("Info", "detail", CLng(idch(n)), Nothing)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")        '把上次留下的表单信息带到下页，继续显示列表，使用户操作更加快捷
    End Sub

    ''' <summary>
    ''' Sets I_unit to 1 for every posted id; cshenheall, tuijianall and hotall repeat this pattern
    ''' with 0, 2 and 3.
    ''' </summary>
    Sub shenheall()
        Dim id, idch, n
        Dim I_type, page, keyword, M_user
        I_type = Request.Form("I_type")     '获得上次留下的表单信息
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")        '获得本次提交的表单信息
        Response.Write(Server.HtmlEncode(id))
        idch = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For n = 0 To UBound(idch)
            DBMS.Execute("update Asean_info set I_unit=1 where id=" & CLng(idch(n)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")        '把上次留下的表单信息带到下页，继续显示列表，使用户操作更加快捷
    End Sub
    Sub cshenheall()
        Dim id, idch, n
        Dim I_type, page, keyword, M_user
        I_type = Request.Form("I_type")     '获得上次留下的表单信息
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")        '获得本次提交的表单信息
        Response.Write(Server.HtmlEncode(id))
        idch = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For n = 0 To UBound(idch)
            DBMS.Execute("update Asean_info set I_unit=0 where id=" & CLng(idch(n)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")        '把上次留下的表单信息带到下页，继续显示列表，使用户操作更加快捷
    End Sub
    Sub tuijianall()
        Dim id, idch, n
        Dim I_type, page, keyword, M_user
        I_type = Request.Form("I_type")     '获得上次留下的表单信息
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")        '获得本次提交的表单信息
        Response.Write(Server.HtmlEncode(id))
        idch = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For n = 0 To UBound(idch)
            DBMS.Execute("update Asean_info set I_unit=2 where id=" & CLng(idch(n)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")        '把上次留下的表单信息带到下页，继续显示列表，使用户操作更加快捷
    End Sub
    Sub hotall()
        Dim id, idch, n
        Dim I_type, page, keyword, M_user
        I_type = Request.Form("I_type")     '获得上次留下的表单信息
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")        '获得本次提交的表单信息
        Response.Write(Server.HtmlEncode(id))
        idch = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For n = 0 To UBound(idch)
            DBMS.Execute("update Asean_info set I_unit=3 where id=" & CLng(idch(n)), ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")        '把上次留下的表单信息带到下页，继续显示列表，使用户操作更加快捷
    End Sub


    ''' <summary>
    ''' Gstr 0 looks Gid up in Asean_BigClass and 1 in Asean_SmallClass, returning whatever
    ''' DBMS.Execute gives for that query; any other Gstr returns the text 获取时错!.
    ''' </summary>
    Public Function GetClassName(ByVal Gid, ByVal Gstr)
        Dim dlclass
        dlclass = ""
        If Gstr = 0 Then
            dlclass = DBMS.Execute("select PBC_name from Asean_BigClass where id=" & Gid & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ElseIf Gstr = 1 Then
            dlclass = DBMS.Execute("select PSC_name from Asean_SmallClass where id=" & Gid & "", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        Else
            dlclass = "获取时错!"
        End If
        Return dlclass
    End Function

    ''' <summary>
    ''' Relies on Page_Load having assigned rs, and closes it before the shared connection.
    ''' </summary>
    Protected Sub Page_Loaded()
        rs.Close()
        rs = Nothing
        DBMS.Close()
    End Sub

End Class
