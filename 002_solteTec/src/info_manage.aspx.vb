' Admin page that lists rows of Asean_info with filters and applies bulk actions to checked rows.
' Page_Load first reads the send query value. A bulk action reads comma-separated ids from the
' posted form, then updates or deletes each row. It then redirects back with the list's keyword,
' page, M_user and I_type, so the admin returns to the same view. With no action, Page_Load builds
' one SELECT from the request filters and loads a paged recordset into Rs for the markup.
' Page_Loaded later closes Rs and the DBMS connection.
Imports ADODB
Public Class Admin_Info_manage
    Inherits AdminPurviewPage
    ''' <summary>
    ''' Level string this page hands to AdminPurviewPage; "Info" is the purview this page requires.
    ''' </summary>
    Public Overrides ReadOnly Property PurviewLevel() As String
        Get
            Return "Info"
        End Get
    End Property
    Protected Rs As SqlRecordset
    ''' <summary>
    ''' Filter values read from the request and kept as Protected fields, so the page's markup class
    ''' can read them back.
    ''' </summary>
    Protected keyword, I_type, I_unit, I_paixu, last As Object

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim action, sql
        action = Request.QueryString("send")
        ' Each bulk action ends in Response.Redirect, which ends the response. So the list query
        ' below runs only when send is empty, missing or an unknown value.
        Select Case action
            Case ""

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

        I_unit = Request("I_unit")
        I_paixu = Request("I_paixu")
        last = Request("last")
        I_type = Request("I_type")
        keyword = Trim(Request("keyword"))
        sql = ""
        ' Filters are checked in a fixed order, and each later match replaces sql entirely instead
        ' of adding to it, so only the last one present counts. With I_unit=2 and keyword=abc, the
        ' keyword query wins and the I_unit filter is dropped. A missing I_unit is Nothing, which
        ' equals "" in VB, so it lists every row.
        If I_unit = "" Then
            sql = "select * from Asean_info order by id desc"
        ElseIf I_unit = 0 Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where I_unit=0 and I_JzTime>=GetDate() order by id desc"
            Else
                sql = "select * from Asean_info where I_unit=0 order by id desc"
            End If
        ElseIf I_unit = 1 Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where I_unit<>0 and I_JzTime>=GetDate() order by id desc"
            Else
                sql = "select * from Asean_info where I_unit<>0 order by id desc"
            End If
        ElseIf I_unit = 2 Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where I_unit=2 and I_JzTime>=GetDate() order by id desc"
            Else
                sql = "select * from Asean_info where I_unit=2 order by id desc"
            End If
        ElseIf I_unit = 3 Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where I_unit=3 and I_JzTime>=GetDate() order by id desc"
            Else
                sql = "select * from Asean_info where I_unit=3 order by id desc"
            End If
        End If
        If I_paixu = 1 Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where I_unit<>0 and I_paixu<>0 and I_JzTime>=GetDate() order by id desc"
            Else
                sql = "select * from Asean_info where I_unit<>0 and I_paixu<>0 order by id desc"
            End If
        End If
        If keyword <> "" Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where (I_title like '%" & Replace(keyword, "'", "''") & "%' or I_userid like '%" & Replace(keyword, "'", "''") & "%') and I_JzTime>=GetDate() order by id desc"
            Else
                sql = "select * from Asean_info where I_title like '%" & Replace(keyword, "'", "''") & "%' or I_userid like '%" & Replace(keyword, "'", "''") & "%' order by id desc"
            End If
        End If
        If I_type <> "" Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where I_type=" & CLng(I_type) & " and I_JzTime>=GetDate() order by id desc"
            Else
                sql = "select * from Asean_info where I_type=" & CLng(I_type) & " order by id desc"
            End If
        End If
        ' last=1 overrides every other filter. With InfoDQTime False it lists only rows whose
        ' I_JzTime is already past; otherwise it lists every row.
        If last = 1 Then
            If Not AppConst.InfoDQTime Then
                sql = "select * from Asean_info where I_JzTime<GetDate() order by id desc"
            Else
                sql = "select * from Asean_info order by id desc"
            End If
        End If
        ' Loads one page of the chosen query at AppConst.SiteListnum rows per page. It takes the
        ' page number from the request and passes 1 as the fallback.
        Rs = SqlRecordset.Get(sql, AppConst.SiteListnum, AppFun.IsNull(Request("page"), 1), "id")
    End Sub

    ''' <summary>
    ''' Deletes each checked row and, for every id, the detail page that MakeHtml generated for it
    ''' under "Info".
    ''' </summary>
    Sub delall()
        Dim I_type, page, keyword, M_user, id, num, b
        I_type = Request.Form("I_type")
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")
        ' RemoveEmptyEntries drops blanks, so "3,,7," yields ids 3 and 7. With no ids, UBound is
        ' -1 and the loop is skipped.
        b = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        ' Ids are processed one by one with no transaction; an empty selection changes nothing.
        ' CLng throws at the first non-numeric entry, and rows handled before it stay changed.
        For num = 0 To UBound(b) Step 1
            DBMS.Execute("delete from Asean_info where id=" & CLng(b(num)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            MakeHtml.DeleteHtmlPage("Info", "detail", CLng(b(num)), Nothing)
        Next
        ' Sends the posted list state back so the redirect lands on the same page and filter; page
        ' falls back to 1.
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")
    End Sub

    ''' <summary>
    ''' Marks each checked row with I_unit=1. cshenheall, tuijianall and hotall repeat this pattern
    ''' with 0, 2 and 3, the values that the I_unit list filter tests.
    ''' </summary>
    Sub shenheall()
        Dim I_type, page, keyword, M_user, id, num, b
        I_type = Request.Form("I_type")
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")
        Response.Write(Server.HtmlEncode(id))
        b = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        ' As in delall, there is no transaction. A non-numeric id stops the loop, and rows updated
        ' before it stay updated.
        For num = 0 To UBound(b) Step 1
            DBMS.Execute("update Asean_info set I_unit=1 where id=" & CLng(b(num)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")
    End Sub

    Sub cshenheall()
        Dim I_type, page, keyword, M_user, id, num, b
        I_type = Request.Form("I_type")
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")
        Response.Write(Server.HtmlEncode(id))
        b = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For num = 0 To UBound(b) Step 1
            DBMS.Execute("update Asean_info set I_unit=0 where id=" & CLng(b(num)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")
    End Sub

    Sub tuijianall()
        Dim I_type, page, keyword, M_user, id, num, b
        I_type = Request.Form("I_type")
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")
        id = Request.Form("id")
        Response.Write(Server.HtmlEncode(id))
        b = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For num = 0 To UBound(b) Step 1
            DBMS.Execute("update Asean_info set I_unit=2 where id=" & CLng(b(num)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")
    End Sub

    Sub hotall()
        Dim I_type, page, keyword, M_user, id, num, b
        I_type = Request.Form("I_type")
        page = AppFun.IsNull(Request.Form("page"), 1)
        keyword = Request.Form("keyword")
        M_user = Request.Form("M_user")

        id = Request.Form("id")
        Response.Write(Server.HtmlEncode(id))
        b = (id & "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        For num = 0 To UBound(b) Step 1
            DBMS.Execute("update Asean_info set I_unit=3 where id=" & CLng(b(num)), CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Next
        Response.Redirect("info_manage.aspx?keyword=" & Server.UrlEncode(keyword) & "&page=" & Server.UrlEncode(page) & "&M_user=" & Server.UrlEncode(M_user) & "&I_type=" & Server.UrlEncode(I_type) & "")
    End Sub

    ''' <summary>
    ''' Returns a class name by id. Gstr 0 reads PBC_name from Asean_BigClass, Gstr 1 reads PSC_name
    ''' from Asean_SmallClass, and any other value gives a fixed error text. The result is whatever
    ''' DBMS.Execute returns.
    ''' </summary>
    Function GetClassName(ByVal Gid, ByVal Gstr)
        GetClassName = ""
        Select Case Gstr
            Case 0
                GetClassName = DBMS.Execute("select PBC_name from Asean_BigClass where id=" & Gid & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Case 1
                GetClassName = DBMS.Execute("select PSC_name from Asean_SmallClass where id=" & Gid & "", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
            Case Else
                GetClassName = "获取时错!"
        End Select
    End Function

    ''' <summary>
    ''' Releases Rs and the DBMS connection, so it must run only after the markup has finished
    ''' reading Rs. It has no Handles clause, so it runs only where something calls it.
    ''' </summary>
    Protected Sub Page_Loaded()
        Rs.Close()
        Rs = Nothing
        DBMS.Close()
    End Sub

End Class
