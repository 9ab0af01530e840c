' Serves the classified-ads search page. Page_Load builds a query over approved ads from the item
' and keyword request values, sorts it, and positions the recordset on the requested page of 40.
' RecordList renders that page as cards four to a row and pads the last row with promotional
' cards, while RecordCount and Pagination read the same rs for totals and page links. The rs field
' is shared state, so the tag members depend on Page_Load having run first, and Page_Loaded closes
' the DBMS connection.
Imports System.Web

Public Class classad_search
    Inherits TempletPage
    Protected thename As String
    Protected rs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim keyword, item
        ' Both request values are trimmed; only an item that NotNull accepts sets thename.
        keyword = Trim(Request("keyword"))
        item = Trim(Request("item"))
        If NotNull(item) Then
            thename = item
        End If

        Dim sql As Object
        sql = "select * from Asean_classad where mark=1 "
        ' The category filter is added unless thename is unset or equals the literal 全部; quotes
        ' are doubled for the SQL literal.
        If Not IsNull(thename) AndAlso Not thename = "全部" Then
            sql = sql + " and type='" & Replace(thename, "'", "''") & "'"
        End If

        ' The keyword is matched as a substring against title, text and type, with single quotes
        ' doubled so it stays inside the literals.
        If NotNull(keyword) Then
            keyword = Replace(keyword, "'", "''")
            sql = sql + " and (title Like '%" + keyword + "%' or text Like '%" + keyword + "%' or type Like '%" + keyword + "%')"
        End If

        ' Ads with money sort first, then top-pinned ones, then the highest adid.
        sql = sql + " order by money desc,ontop desc,adid desc"
        rs = DBMS.Execute(sql, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' The page size of 40 also bounds how many cards RecordList renders.
        rs.pagesize = 40
        ' An empty result has no page to select, so positioning is skipped and RecordList renders
        ' only placeholder cards.
        If Not rs.eof Then
            Dim pg As Object = IsNull(Request("page"), "1")
            ' The requested page is clamped: a non-numeric value or one below 1 gives page 1, and
            ' one above PageCount gives the last page, so page=9 with 3 pages shows page 3; CInt
            ' rounds a fraction.
            If Not IsNumeric(pg) OrElse CDbl(pg) < 1 Then
                rs.AbsolutePage = 1
            ElseIf CDbl(pg) > rs.PageCount Then
                rs.AbsolutePage = rs.PageCount
            Else
                rs.AbsolutePage = CInt(pg)
            End If
        End If
        Recordsets.Add(rs)
    End Sub
    <PageTag()> _
    Protected Function GetListType() As Object
        Dim o As New classad_index.ClassListType
        Return o.GetListType()
    End Function
    <PageTag("记录列表", Nothing)> _
    Protected Function RecordList() As String
        On Error Resume Next
        Dim sc As String, i
        sc = ""
        sc = sc + vbNewLine + "<table style=""width:778"" border=""0"" cellpadding=""0"" cellspacing=""0"" align=""center"">"
        sc = sc + vbNewLine + "<tr>"

        i = 0
        Do While Not rs.eof And i < rs.PageSize
            sc = sc + vbNewLine + "<td style=""width:25%"" valign=""top"">"
            sc = sc + vbNewLine + "<table style=""background-color:#CAE2F8; width:99%"" border=""0"" align=""center"" cellpadding=""1"" cellspacing=""1"">"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td style=""height:24; width:100%"" align=""center"" bgcolor=""" + HttpUtility.HtmlEncode(IsNull(rs("bgcolor1").Value, "#EFF7FE") & "") + """>"
            sc = sc + vbNewLine + "<a href=""" & GetDetailUrl(rs("adid").Value, "classad", Nothing, True) & """ target=""_blank"">"
            sc = sc + vbNewLine + "" & IIf(IsTrue(rs("cu").Value), "<b>", "") & ""
            sc = sc + vbNewLine + "<font style=""font-size:14px"""
            ' A color attribute is written only when the ad sets one.
            If rs("color").Value <> "" Then
                sc = sc + vbNewLine + "color=""" & HttpUtility.HtmlEncode(rs("color").Value & "") & """"
            End If

            sc = sc + vbNewLine + ">" + HttpUtility.HtmlEncode(FixedLenText(rs("title").Value, 20, "…") & "") + "</font>"
            sc = sc + vbNewLine + "" & IIf(IsTrue(rs("cu").Value), "</b>", "") & ""
            sc = sc + vbNewLine + "</a>"
            sc = sc + vbNewLine + "</td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "<tr>"
            ' The title goes into a JavaScript string inside an HTML attribute, so it is
            ' JavaScript-encoded first and then HTML-encoded.
            sc = sc + vbNewLine + "<td style=""background-color:#FFFFFF; height:127; width:100%; cursor: hand"" align=""center"" valign=""top"" onclick=""window.open('" + "" & GetDetailUrl(rs("adid").Value, "classad", Nothing, True) & "" + "','_blank')"" onmouseover=""MM_displayStatusMsg('键连至 " & HttpUtility.HtmlEncode(HttpUtility.JavaScriptStringEncode(rs("title").Value & "")) & "');return true;return document.MM_returnValue"" onmouseout=""statusOut();"">"
            ' A picture path containing :// is used as given, and any other path is taken as a
            ' file under /upload/classad/. Without a picture, the text cut by FixedLenText to 75
            ' plus the contact name and phone fill the cell.
            If NotNull(rs("pic").Value) Then
                sc = sc + vbNewLine + "<img src=""" & HttpUtility.HtmlEncode(IIf(InStr(rs("pic").Value, "://") > 0, rs("pic").Value, "/upload/classad/" & rs("pic").Value & "") & "") & """ border=""0"" width=""180"" height=""123"" />"
            Else
                sc = sc + vbNewLine + "<table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""1"">"
                sc = sc + vbNewLine + "<tr>"
                sc = sc + vbNewLine + "<td style=""width:100%; word-break:break-all"">" + HttpUtility.HtmlEncode(FixedLenText(rs("text").Value, 75, "…") & "") + ""
                sc = sc + vbNewLine + "&nbsp;(联系人:" & HttpUtility.HtmlEncode(rs("username").Value & "") & "|电话:" & HttpUtility.HtmlEncode(rs("tel").Value & "") & ")</td>"
                sc = sc + vbNewLine + "</tr>"
                sc = sc + vbNewLine + "</table>"
            End If
            sc = sc + vbNewLine + "</td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td style=""background-color:#EFF7FE; width:100%"" align=""center""><font color=""#FF0000"">发布时间:</font> <font color=""#008000"">" & FormatDateTime(CDate(rs("date").Value), DateFormat.ShortDate) & "</font> <font color=""#FF0000"">&nbsp;点击：" & rs("hits").Value & "</font><br>"

            ' Only one badge shows, chosen in order: ontop, then money, then a member uid,
            ' otherwise guest.
            If IsTrue(rs("ontop")) Then
                sc = sc + vbNewLine + "<font color=""#FF0000"">固顶信息</font>"
            ElseIf IsTrue(rs("money")) Then
                sc = sc + vbNewLine + "<font color=""#FF6600"">竞价信息</font>"

            ElseIf NotNull(rs("uid")) Then
                sc = sc + vbNewLine + "<font color=""#FF0000"">会员</font>"
            Else
                sc = sc + vbNewLine + "<font color=""#990000"">游客</font>"
            End If

            ' Days left is the day count from today to stop; an expired ad gives a negative
            ' number.
            sc = sc + vbNewLine + "<font color=""#008000"">↑有效期还有" + CStr(DateDiff("d", Date.Today, rs("stop").Value)) + "天↑</font>"
            sc = sc + vbNewLine + "</td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "</table>"
            sc = sc + vbNewLine + "<table style=""height:2; width:100%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td></td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "</table></td>"
            i = i + 1
            If i Mod 4 = 0 Then
                sc = sc + vbNewLine + "</tr><tr>"
            End If
            rs.movenext()
        Loop

        ' Pads the last row to four cells. With 6 cards, 6 Mod 4 = 2, so ii runs from 2 to 3 and
        ' adds two placeholders; with 0 or 8 cards, ii runs from 0 to 3 and adds a full row of
        ' four.
        For ii As Integer = (i Mod 4) To 3
            sc = sc + vbNewLine + "<td style=""width:25%"">"
            sc = sc + vbNewLine + "<table style=""width:100%"" border=""0"" cellpadding=""1"" cellspacing=""1"">"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td style=""background-color:#ffe8e8; height:24; width:100%; BORDER-RIGHT: #dd91a5 1px dotted; BORDER-TOP: #dd91a5 1px dotted; BORDER-LEFT: #dd91a5 1px dotted; BORDER-BOTTOM: #dd91a5 1px dotted"" align=""center""><b><font style=""font-size:14px"" ><font color=""red"">分类信息 针对性强</font></font></b></td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td style=""height:127; width:100%; BORDER-RIGHT: #dd91a5 1px dotted; BORDER-TOP: #dd91a5 1px dotted; BORDER-LEFT: #dd91a5 1px dotted; BORDER-BOTTOM: #dd91a5 1px dotted""><div align=""center"">"
            sc = sc + vbNewLine + "<table style=""width:93%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td style=""width:100%""><p style=""margin-top: 2"" align=""center""><font color=""red"">茫茫商海何处有生意<br>"
            sc = sc + vbNewLine + "<br>"
            sc = sc + vbNewLine + "分类信息处处是商机</font><br>"
            sc = sc + vbNewLine + "<br>"
            sc = sc + vbNewLine + "本栏目诚征各类供求信息</p></td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "</table>"
            sc = sc + vbNewLine + "</div></td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "<tr>"
            sc = sc + vbNewLine + "<td style=""width:100%; BORDER-RIGHT: #92dcb9 1px dotted; BORDER-TOP: #92dcb9 1px dotted; BORDER-LEFT: #92dcb9 1px dotted; BORDER-BOTTOM: #92dcb9 1px dotted"" align=""center""><font color=""#008000"">" + AppConst.SiteUrl + "</font> <br>"
            sc = sc + vbNewLine + "<font color=""#FF0000"">本站信息</font> <font color=""#008000"">有效期还有365天</font> </td>"
            sc = sc + vbNewLine + "</tr>"
            sc = sc + vbNewLine + "</table></td>"
        Next

        sc = sc + vbNewLine + "</tr>"
        sc = sc + vbNewLine + "</table>"
        RecordList = sc
    End Function

    <PageTag("记录总数", Nothing)> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' Counts every matching record, not just the current page.
            Return rs.RecordCount
        End Get
    End Property
    <PageTag("分页", Nothing)> _
    Protected Function Pagination() As String
        ' The current page is passed as Val of the page request value, so a non-numeric value
        ' becomes 0.
        Return AppFun.ClientPagination(rs.PageCount, rs.RecordCount, rs.PageSize, "页次：<b>{1}/{0}</b>&nbsp;&nbsp;每页<b>{3}</b>条&nbsp;&nbsp;共刊登<b>{2}</b>条信息", Val(AppFun.IsNull(Request("page"), "1")), True)
    End Function

    ''' <summary>
    ''' Closes the DBMS connection that the page's query ran on; run it only after the tag members
    ''' have read rs.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
