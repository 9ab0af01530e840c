Imports b2b.Web.PageTemplate
''' <summary>
''' Renders one page of active classified ads (mark=1) as a four-column card grid, optionally
''' filtered by the "name" request value matched against the type column. Page_Load runs the query
''' and moves the shared recordset rs to the requested page. The tag members RecordList, RecordCount
''' and Pagination then read that same positioned recordset, so Page_Load must run before any of
''' them. Page_Loaded closes the page through the base class once the tags are done.
''' </summary>
Public Class classad_type : Inherits TempletPage

    Protected thename As String
    Protected rs As ADODB.Recordset
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        thename = Request("name")
        ' The query always starts with a WHERE clause, so the optional filter can simply be
        ' appended with " and ".
        Dim sqlstr = "select * from Asean_classad where mark=1 "
        If Not IsNull(thename) Then
            ' Single quotes are doubled so a type name such as O'Brien stays inside the SQL string
            ' literal.
            sqlstr = sqlstr & " and type='" & Replace(thename, "'", "''") & "'"
        End If
        ' Bid ads sort first, then pinned ads, then newer ads, since adid decides ties.
        sqlstr = sqlstr & " order by money desc,ontop desc,adid desc"
        ' A keyset cursor supplies the RecordCount, PageCount and AbsolutePage values that the
        ' paging below and the RecordCount and Pagination tags rely on.
        rs = Execute(sqlstr, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rs.PageSize = 40
        ' AbsolutePage is only set when there are rows; with no rows the recordset stays at EOF
        ' and RecordList draws only placeholder cards.
        If Not rs.EOF Then
            Dim pageNo As Integer
            ' A missing, non-numeric or non-positive page value falls back to page 1.
            If Not Integer.TryParse(IsNull(Request("page"), "1"), pageNo) OrElse pageNo < 1 Then pageNo = 1
            ' Requests past the end show the last page. With 95 rows and 40 per page, PageCount is
            ' 3, so page=7 becomes 3.
            If pageNo > rs.PageCount Then pageNo = rs.PageCount
            rs.AbsolutePage = pageNo
        End If
        ' Registers rs in the base class's Recordsets collection.
        Recordsets.add(rs)
    End Sub

    <PageTagAttribute()> _
    Protected Function GetListType()
        Dim cls As New classad_index.ClassListType
        Return cls.GetListType()
    End Function

    <PageTagAttribute("记录列表")> _
    Protected Function RecordList() As String
        On Error Resume Next
        Dim i As Object, str As String
        str = ""
        str = str & vbCrLf & "<table style=""width:778"" border=""0"" cellpadding=""0"" cellspacing=""0"" align=""center"">"
        str = str & vbCrLf & "<tr>"
        i = 0
        ' The i < PageSize check stops after 40 cards, so later pages are not drawn as well.
        While Not rs.EOF AndAlso i < rs.PageSize

            str = str & vbCrLf & "<td style=""width:25%"" valign=""top"">"
            str = str & vbCrLf & "<table style=""background-color:#CAE2F8; width:99%"" border=""0"" align=""center"" cellpadding=""1"" cellspacing=""1"">"
            str = str & vbCrLf & "<tr>"
            ' A null bgcolor1 falls back to the same light blue used by the footer cell.
            str = str & vbCrLf & "<td style=""height:24; width:100%"" align=""center"" bgcolor=""" & HtmlText(IsNull(rs.Fields("bgcolor1").value, "#EFF7FE")) & """>"
            str = str & vbCrLf & "<a href=""" & GetDetailUrl(rs.Fields("adid").value, "classad", Nothing, True) & """ target=""_blank"">"
            ' A true cu value wraps the title in bold; the matching close tag is added after the
            ' font element.
            str = str & vbCrLf & "" & IIf(IsTrue(rs.Fields("cu").value), "<b>", "") & ""
            str = str & vbCrLf & "<font style=""font-size:14px"""
            If rs.Fields("color").Value <> "" Then
                ' The preceding vbCrLf separates this attribute from the style attribute.
                str = str & vbCrLf & "color=""" & HtmlText(rs.Fields("color").Value) & """"
            End If
            ' Titles are cut to 20 characters with an ellipsis before they are HTML-encoded.
            str = str & vbCrLf & ">" & HtmlText(FixedLenText(rs.Fields("title").value, 20, "…")) & "</font>"
            str = str & vbCrLf & "" & IIf(IsTrue(rs.Fields("cu").value), "</b>", "") & ""
            str = str & vbCrLf & "</a>"
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "<tr>"
            ' The title is JavaScript-encoded for the string literal and then HTML-encoded because
            ' that literal sits inside an HTML attribute.
            str = str & vbCrLf & "<td style=""background-color:#FFFFFF; height:127; width:100%; cursor: hand"" align=""center"" valign=""top"" onclick=""window.open('" & GetDetailUrl(rs.Fields("adid").value, "classad", Nothing, True) & "','_blank')"" onmouseover=""MM_displayStatusMsg('键连至 " & HtmlText(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(rs.Fields("title").value))) & "');return true;return document.MM_returnValue"" onmouseout=""statusOut();"">"
            If NotNull(rs.Fields("pic").value) Then
                ' A pic value that contains "://" is used as a full URL. Any other value is
                ' treated as a file name under /upload/classad/.
                str = str & vbCrLf & "<img src=""" & HtmlText(IIf(InStr(rs.Fields("pic").value, "://") > 0, rs.Fields("pic").value, "/upload/classad/" & rs.Fields("pic").value)) & """ border=""0"" width=""180"" height=""123"" />"
            Else
                ' Without a picture, the card shows up to 75 characters of the ad text plus the
                ' contact name and phone number.
                str = str & vbCrLf & "<table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""1"">"
                str = str & vbCrLf & "<tr>"
                str = str & vbCrLf & "<td style=""width:100%; word-break:break-all"">" & HtmlText(FixedLenText(rs.Fields("text").value, 75, "…")) & ""
                str = str & vbCrLf & "&nbsp;(联系人:" & HtmlText(rs.Fields("username").value) & "|电话:" & HtmlText(rs.Fields("tel").value) & ")</td>"
                str = str & vbCrLf & "</tr>"
                str = str & vbCrLf & "</table>"
            End If
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""background-color:#EFF7FE; width:100%"" align=""center""><font color=""#FF0000"">发布时间:</font> <font color=""#008000"">" & FormatDateTime(rs.Fields("date").value, DateFormat.ShortDate) & "</font> <font color=""#FF0000"">&nbsp;点击：" & rs.Fields("hits").value & "</font><br>"
            ' Only one badge is shown, checked in this order: pinned, then bid, then member ad
            ' (uid present), then guest.
            If IsTrue(rs.Fields("ontop").Value) Then
                str = str & vbCrLf & "<font color=""#FF0000"">固顶信息</font>"
            ElseIf IsTrue(rs.Fields("money").Value) Then
                str = str & vbCrLf & "<font color=""#FF6600"">竞价信息</font>"
            ElseIf NotNull(rs.Fields("uid").Value) Then
                str = str & vbCrLf & "<font color=""#FF0000"">会员</font>"
            Else
                str = str & vbCrLf & "<font color=""#990000"">游客</font>"
            End If
            ' Counts the days from today to the stop date; the number is negative once the ad has
            ' expired.
            str = str & vbCrLf & "<font color=""#008000"">↑有效期还有" & DateDiff("d", Date.Today, rs.Fields("stop").Value) & "天↑</font>"
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table>"
            str = str & vbCrLf & "<table style=""height:2; width:100%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table></td>"
            i = i + 1
            ' Closes the table row after every fourth card.
            If i Mod 4 = 0 Then
                str = str & vbCrLf & "</tr><tr>"
            End If
            rs.MoveNext()
        End While
        '填满一行
        For j As Integer = i Mod 4 To 3
            str = str & vbCrLf & "<td style=""width:25%"">"
            str = str & vbCrLf & "<table style=""width:100%"" border=""0"" cellpadding=""1"" cellspacing=""1"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""background-color:#ffe8e8; height:24; width:100%; BORDER-RIGHT: #dd91a5 1px dotted; BORDER-TOP: #dd91a5 1px dotted; BORDER-LEFT: #dd91a5 1px dotted; BORDER-BOTTOM: #dd91a5 1px dotted"" align=""center""><b><font style=""font-size:14px"" ><font color=""red"">分类信息 针对性强</font></font></b></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""height:127; width:100%; BORDER-RIGHT: #dd91a5 1px dotted; BORDER-TOP: #dd91a5 1px dotted; BORDER-LEFT: #dd91a5 1px dotted; BORDER-BOTTOM: #dd91a5 1px dotted""><div align=""center"">"
            str = str & vbCrLf & "<table style=""width:93%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""width:100%""><p style=""margin-top: 2"" align=""center""><font color=""red"">茫茫商海何处有生意<br>"
            str = str & vbCrLf & "<br>"
            str = str & vbCrLf & "分类信息处处是商机</font><br>"
            str = str & vbCrLf & "<br>"
            str = str & vbCrLf & "本栏目诚征各类供求信息</p></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table>"
            str = str & vbCrLf & "</div></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""width:100%; BORDER-RIGHT: #92dcb9 1px dotted; BORDER-TOP: #92dcb9 1px dotted; BORDER-LEFT: #92dcb9 1px dotted; BORDER-BOTTOM: #92dcb9 1px dotted"" align=""center""><font color=""#008000"">" & AppConst.SiteUrl & "</font> <br>"
            str = str & vbCrLf & "<font color=""#FF0000"">本站信息</font> <font color=""#008000"">有效期还有365天</font> </td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table></td>"
        Next
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function

    <PageTagAttribute("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            Return rs.RecordCount
        End Get
    End Property

    <PageTagAttribute("分页")> _
    Protected Function Pagination() As String
        ' The current page passed here comes from Val of the raw page parameter, defaulting to 1.
        Return ClientPagination(rs.PageCount, rs.RecordCount, rs.PageSize, "页次：<b>{1}/{0}</b>&nbsp;&nbsp;每页<b>{3}</b>条&nbsp;&nbsp;共刊登<b>{2}</b>条信息", Val(IsNull(Request("page"), "1")), True)
    End Function

    Protected Sub Page_Loaded()
        Close()
    End Sub

    Private Function HtmlText(ByVal value As Object) As String
        ' Convert.ToString turns Nothing and DBNull into an empty string, so null fields render as
        ' nothing rather than throwing.
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

End Class
