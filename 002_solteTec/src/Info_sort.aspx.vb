' Renders a listing page of information records for one small class, with type tabs, a search
' form, sort links, a hot list and a paged results table. Page_Load builds one query from the
' request's I_type, view and page values, opens it into rslist and moves to the requested page.
' RecordList, RecordCount and Pagination all read that shared recordset, so they rely on Page_Load
' having run first. GetHotInfo and GetTopCompanyRecordset run their own queries on DBMS.
' Page_Loaded closes rslist and the DBMS connection, so it has to come after every member that
' reads either.
Imports ADODB
Imports System.Data.SqlClient
Public Class Info_sort
    Inherits TempletPage

    ''' <summary>
    ''' Recordset filled by Page_Load and shared by RecordList, RecordCount and Pagination. Its
    ''' cursor position carries over between them, because RecordList advances it row by row.
    ''' </summary>
    Protected rslist As Recordset
    ''' <summary>
    ''' Requested type taken from the query string in Page_Load. InfoTypeLink compares it against
    ''' each tab's value to pick the highlighted button.
    ''' </summary>
    Protected I_Type As Integer

    ''' <summary>
    ''' Builds the main list query, opens it read-only with a keyset cursor, sets the page size and
    ''' jumps to the requested page. Every render member that reads rslist depends on this having
    ''' run.
    ''' </summary>
    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The inner joins keep only records whose user has both a member row and a company row.
        ' Records with I_unit equal to 0 are excluded. The remaining filters and the ORDER BY
        ' clause are appended below in a fixed order.
        Dim sqlCmd = "select  Asean_info.I_bigclassid,Asean_Member.M_online,Asean_Member.M_Habitus,Asean_Member.M_userid,Asean_info.I_pic,Asean_info.I_hits,Asean_info.I_userid,Asean_info.I_smallPic,Asean_info.I_title,Asean_info.I_paixu,Asean_info.I_company,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_Member.M_province,Asean_Member.M_city,Asean_Member.M_Habitus,Asean_info.I_fbtime,Asean_info.ID as ID FROM Asean_info INNER JOIN Asean_Member ON Asean_Member.M_Userid = Asean_info.I_Userid INNER JOIN Asean_Company ON Asean_Member.M_Userid = Asean_Company.C_Userid where I_unit<>0 and I_smallclassid=" & SmallClassId

        ' Zero means no type filter.
        I_Type = IsNull(Request("I_type"), 0)
        ' With I_type=2 and view=date, the query ends "... I_smallclassid=<id> and I_type=2 ...
        ' order by  I_FbTime desc". The extra space in that tail is harmless.
        If I_Type > 0 Then sqlCmd &= " and I_type=" & I_Type
        ' When InfoDQTime is False, expired records are hidden by comparing I_JzTime with today's
        ' date. The date is formatted as zero-padded year, month and day, so text ordering matches
        ' date ordering.
        If InfoDQTime = False Then sqlCmd &= " and I_JzTime>='" & Date.Today.ToString("yyyy.MM.dd") & "'"

        ' Every view value appends some ordering, so " order by" can be written before the Select
        ' Case.
        sqlCmd &= " order by"

        Dim sqlorder
        ' The values "layer", "date" and "hits" match the links built in ViewLink. Its "default"
        ' link, and any other or missing value, fall through to Case Else.
        Select Case Request("view")
            Case "layer" : sqlorder = " M_Habitus desc,I_FbTime desc"
            Case "date" : sqlorder = " I_FbTime desc"
            Case "hits" : sqlorder = " I_hits desc"
            Case Else : sqlorder = "I_paixu desc,M_Habitus desc,Asean_info.id desc"
        End Select

        ' The Case Else text has no leading space of its own. This separator keeps it from running
        ' into "by".
        sqlCmd = sqlCmd & " " & sqlorder & ""
        ' The keyset cursor is what lets RecordCount, PageCount and AbsolutePage report real
        ' values. A forward-only ADO cursor would not support them.
        rslist = DBMS.Execute(sqlCmd, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        rslist.PageSize = SiteListnum
        ' AbsolutePage is only set when there are rows, because an empty recordset cannot be
        ' positioned on a page. The page number defaults to 1 when the request has none.
        If rslist.EOF = False Then rslist.AbsolutePage = IsNull(Request("page"), 1)
        ' Registers the recordset with the base page's Recordsets collection.
        Me.Recordsets.Add(rslist)

    End Sub

    ''' <summary>
    ''' Draws six type tabs in the order 1, 2, 4, 6, 3, 5, followed by two publish links. Only the
    ''' tab whose value equals I_Type uses the "_b" button image. For example, I_Type=4 gives
    ''' Class_button_b.gif on the third tab and Class_button.gif on the others.
    ''' </summary>
    <PageTag("商机类型链接")> _
    Protected Function InfoTypeLink() As String
        Dim str As String
        str = ""
        str = str & vbCrLf & "<table style=""height:30; width:100%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 1, "_b", "") & ".gif)"">"
        ' Each tab passes its own type value as the last GetSortUrl argument. That value comes
        ' back to Page_Load as I_type.
        str = str & vbCrLf & "<a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, Nothing, 1, 1) & """ class=""Font14"">供应商机</a>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 2, "_b", "") & ".gif)"">"
        str = str & vbCrLf & "<a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, Nothing, 1, 2) & """ class=""Font14"">求购商机</a>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 4, "_b", "") & ".gif)"">"
        str = str & vbCrLf & "<a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, Nothing, 1, 4) & """ class=""Font14"">代理商机</a>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 6, "_b", "") & ".gif)"">"
        str = str & vbCrLf & "<a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, Nothing, 1, 6) & """ class=""Font14"">加工商机</a>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 3, "_b", "") & ".gif)"">"
        str = str & vbCrLf & "<a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, Nothing, 1, 3) & """ class=""Font14"">项目合作</a>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 5, "_b", "") & ".gif)"">"
        str = str & vbCrLf & "<a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, Nothing, 1, 5) & """ class=""Font14"">库存产品</a>"
        str = str & vbCrLf & "</td>"
        str = str & vbCrLf & "<td align=""center""><table  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""width:20"" align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/pub_icon.gif"" width=""20"" height=""15"" /></td>"
        ' Both publish links send the user to the same jumpurl inside the user area.
        str = str & vbCrLf & "<td align=""center""><span class=""style7""><a href=""../" & UserPath & "/User_system_index.aspx?jumpurl=user_info_add.aspx""><font color=""#FFFFFF"">发布求购商机</font></a></span></td>"
        str = str & vbCrLf & "<td style=""width:10"" align=""center""></td>"
        str = str & vbCrLf & "<td style=""width:20"" align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/pub_icon.gif"" width=""20"" height=""15"" /></td>"
        str = str & vbCrLf & "<td align=""center""><span class=""style7""><a href=""../" & UserPath & "/User_system_index.aspx?jumpurl=user_info_add.aspx""><font color=""#FFFFFF"">发布供应商机</font></a></span></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function

    ''' <summary>
    ''' Builds a GET form aimed at search.aspx, so its field names (keyword, postTime, Dinfo,
    ''' I_type) become the query-string names that page receives. Submission goes through a
    ''' client-side check() function.
    ''' </summary>
    <PageTag("搜索表单")> _
    Protected Function SearchForm() As String
        Dim str As String
        str = ""
        str = str & vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        str = str & vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:46; width:70"" align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/search.jpg"" width=""105"" height=""37"" /></td>"
        str = str & vbCrLf & "<td style=""width:166"" align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""25"" /></td>"
        ' The time-range dropdown appears only under the same InfoDQTime condition that makes
        ' Page_Load hide expired records.
        If InfoDQTime = False Then
            str = str & vbCrLf & "<td style=""width:138"" align=""center""><select name=""postTime"" value=""0"">"
            str = str & vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            str = str & vbCrLf & "<option value=""1"">显示今日最新</option>"
            str = str & vbCrLf & "<option value=""3"">显示最近3天</option>"
            str = str & vbCrLf & "<option value=""5"">显示最近5天</option>"
            str = str & vbCrLf & "<option value=""7"">显示最近7天</option>"
            str = str & vbCrLf & "<option value=""10"">显示最近10天</option>"
            str = str & vbCrLf & "<option value=""30"">显示最近30天</option>"
            str = str & vbCrLf & "<option value=""60"">显示最近60天</option>"
            str = str & vbCrLf & "<option value=""180"">显示最近半年</option>"
            str = str & vbCrLf & "</select></td>"
        End If
        str = str & vbCrLf & "<td style=""width:154"" align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        str = str & vbCrLf & "<option value="""">搜索所有行业...</option>"
        ' The industry options are generated with the current BigClassId passed in. An empty value
        ' on the first option stands for all industries.
        str = str & vbCrLf & GetBigClassOptions(BigClassId)
        str = str & vbCrLf & "</select></td>"

        ' This dropdown always starts on type 1, whatever I_Type the page is currently showing.
        str = str & vbCrLf & "<td style=""width:107"" align=""center""><select name=""I_type"" id=""I_type"">"
        str = str & vbCrLf & "<option value=""1"" selected=""selected"">供应信息</option>"
        str = str & vbCrLf & "<option value=""2"">求购信息</option>"
        str = str & vbCrLf & "<option value=""3"">合作信息</option>"
        str = str & vbCrLf & "<option value=""4"">代理信息</option>"
        str = str & vbCrLf & "<option value=""5"">库存信息</option>"
        str = str & vbCrLf & "<option value=""6"">加工信息</option>"
        str = str & vbCrLf & "</select></td>"
        str = str & vbCrLf & "<td style=""width:67"" align=""center""><input type=""image"" class=""font14"" src=""" & SiteUrl & "/" & SkinPath & "/search02.jpg"" width=""48"" height=""21"" /></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</form>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function

    ''' <summary>
    ''' Returns up to rowcount records with I_unit=3 in the current small class, applying the same
    ''' expiry rule as Page_Load. Because every row has I_unit=3, the hit count decides the order.
    ''' </summary>
    <PageTag()> _
    Protected Function GetHotInfo(Optional ByVal rowcount As Integer = 20)

        ' The left join keeps records that have no matching company. For those records C_id and
        ' C_name come back null.
        Dim sqlCmd As String = "select top " & rowcount & " I_title,I_userid,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_info.id FROM Asean_info left JOIN Asean_Company ON (Asean_info.I_Userid = Asean_Company.C_Userid) where I_unit=3 AND Asean_info.I_smallclassid=" & SmallClassId
        If InfoDQTime = False Then sqlCmd = sqlCmd & " and I_JzTime>='" & Date.Today.ToString("yyyy.MM.dd") & "'"
        sqlCmd = sqlCmd & " order by Asean_info.I_unit desc,Asean_info.I_hits desc"

        Dim rs As Object = DBMS.Execute(sqlCmd, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        Dim str As String = "<table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        Do Until rs.eof
            str = str & "<tr>" & vbCrLf
            str = str & "<td style='width:9%'><div align='center'><img src='../images/C_YD.gif' /></div></td>" & vbCrLf
            str = str & "<td style='height:24; width:91%'>" & vbCrLf
            ' The title is cut to 28 characters with an ellipsis for display, while the full title
            ' goes in the title attribute. Both pass through HtmlText.
            str = str & "<a href='" & GetDetailUrl(rs("id").Value, Nothing, Nothing, True) & "' style='font:12px;' title='" & HtmlText(rs("I_title").Value) & "'>" & HtmlText(FixedLenText(rs("I_title").Value, 28, "…")) & "</a></td>" & vbCrLf
            str = str & "</tr>" & vbCrLf
            str = str & "<tr>" & vbCrLf
            str = str & "<td style='height:21'>&nbsp;</td>" & vbCrLf
            str = str & "<td valign='top'>" & vbCrLf
            ' Replace rewrites each "<a href" in the generated markup so the company link renders
            ' grey.
            str = str & GetCompanyHyperlink(rs("C_id").Value, rs("I_userid").Value, rs("C_Name").Value, 28, False).Replace("<a href", "<a style='color:#999999' href") & "" & vbCrLf
            str = str & "</font></td>" & vbCrLf
            str = str & "</tr>" & vbCrLf
            rs.Movenext()
        Loop
        str = str & "</table>" & vbCrLf
        Return str
    End Function

    ''' <summary>
    ''' Emits the four sort links. Their view values are "default", "layer", "date" and "hits", and
    ''' Page_Load maps them to ORDER BY clauses.
    ''' </summary>
    <PageTag("视图链接")> _
    Protected Function ViewLink() As String
        Dim str As String
        str = ""
        str = str & vbCrLf & "<table style=""width:100%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""width:7%"" valign=""bottom""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        str = str & vbCrLf & "<td style=""width:16%""><a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, "default", Nothing, Nothing) & """>默认排序</a></td>"
        str = str & vbCrLf & "<td style=""width:5%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        str = str & vbCrLf & "<td style=""width:20%""><a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, "layer", Nothing, Nothing) & """>按会员级别</a></td>"
        str = str & vbCrLf & "<td style=""width:6%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        str = str & vbCrLf & "<td style=""width:19%""><a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, "date", Nothing, Nothing) & """>按发布时间</a></td>"
        str = str & vbCrLf & "<td style=""width:6%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        str = str & vbCrLf & "<td style=""width:21%""><a href=""" & GetSortUrl(BigClassId, SmallClassId, Nothing, "hits", Nothing, Nothing) & """>按活跃数</a></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function



    ''' <summary>
    ''' Writes one table row per record, starting from the cursor position Page_Load left. It stops
    ''' after PageSize rows or at EOF, whichever comes first, so the last page can be shorter. The
    ''' rows sit inside a form posting to than.aspx, and the "than" checkboxes carry the record ids.
    ''' </summary>
    <PageTag("记录列表")> _
    Protected Function RecordList() As String
        Dim str As String
        str = ""
        str = str & vbCrLf & "<table style=""background-color:#FFFFFF; width:100%""  border=""0"" cellpadding=""3"" cellspacing=""1"">"
        str = str & vbCrLf & "<form name=""list"" method=""post"" action=""than.aspx"">"
        str = str & vbCrLf & "<tr style=""background-color:#E7E7E7"">"
        str = str & vbCrLf & "<td align=""center""><input type=""submit"" name=""Submit"" value=""对比"" onclick=""location.href='than.aspx'"" /></td>"
        str = str & vbCrLf & "<td align=""center""><input name=""itext"" type=""hidden""  size=""10"" /></td>"
        str = str & vbCrLf & "<td style=""height:24""><div align=""center""><font color=""#666666"">供求信息/公司</font></div></td>"
        str = str & vbCrLf & "<td><div align=""center""><font color=""#666666"">产品所在地</font></div></td>"
        str = str & vbCrLf & "<td><div align=""center"">"
        str = str & vbCrLf & "<div align=""center""><font color=""#666666"">" & SiteNameFW & "状态</font></div>"
        str = str & vbCrLf & "</div></td>"
        str = str & vbCrLf & "</tr>"
        Dim i
        ' This loop advances rslist. Anything that reads the current row after RecordList will
        ' find the cursor past this page.
        For i = 0 To rslist.PageSize - 1
            If rslist.EOF = True Then Exit For
            ' Rows alternate colour by loop index. Even indexes get #f7f7f7 and odd ones #ffffff:
            ' for i=3, 3 Mod 2 is 1, which picks #ffffff. Each row's element id is "info" plus the
            ' record id, and that is the element the checkbox hands to selectcolor.
            str = str & vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(i Mod 2) & """ id=""info" & rslist.Fields("id").Value & """>"
            str = str & vbCrLf & "<td style=""width:7%"" align=""center""><input name=""than"" type=""checkbox"" id=""than"" value=""" & rslist.Fields("id").Value & """ onclick=""selectcolor(info" & rslist.Fields("id").Value & ",this," & rslist.Fields("id").Value & ")"" /></td>"
            str = str & vbCrLf & "<td style=""width:16%"" align=""center""><table style=""height:110; width:110"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td><table style=""height:75; width:75"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td><table style=""background-color:#999999; height:75; width:75"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            str = str & vbCrLf & "<tr>"
            str = str & vbCrLf & "<td style=""background-color:#ffffff; height:100; width:100"" noWrap align=""middle"">"
            ' A null small picture shows a text placeholder instead of an image. Otherwise the
            ' file name is joined to the ../upload/info/ folder and linked to the detail page.
            If IsNull(rslist.Fields("I_smallPic").Value) Then
                str = str & vbCrLf & "<font color=""#666666"">无图</font>"
            Else
                str = str & vbCrLf & "<a href=""" & GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & """><img src=""../upload/info/" & rslist.Fields("I_smallPic").Value & """ width=""75"" height=""75"" border=""0"" /></a>"
            End If
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table></td>"
            str = str & vbCrLf & "</tr>"
            str = str & vbCrLf & "</table></td>"
            str = str & vbCrLf & "<td style=""width:39%"">"
            str = str & vbCrLf & "<div style=""float:left; padding-left:1px;"">"
            str = str & vbCrLf & "<a href=""" & GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & """ style=""font:14px;font-weight: bold;"">" & HtmlText(rslist.Fields("I_title").Value) & "</a>"
            ' The company link uses M_Habitus together with the company and member ids, and limits
            ' the name to 28 characters.
            str = str & vbCrLf & "<br>" & GetCompanyLink(rslist.Fields("M_Habitus").Value, rslist.Fields("c_id").Value, rslist.Fields("M_userid").Value, rslist.Fields("C_name").Value, 28, Nothing) & ""
            str = str & vbCrLf & "<br><font color=""#999999"">Uptime:" & FormatDateTime(rslist.Fields("I_FBtime").Value, DateFormat.ShortDate) & " Hit:" & rslist.Fields("I_hits").Value & "</font>"
            str = str & vbCrLf & "<br>"
            ' The company name is URL-encoded into a keyword search. Convert.ToString turns a null
            ' name into an empty string rather than failing. CountInfo is called once for every
            ' row rendered.
            str = str & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(Convert.ToString(rslist.Fields("C_name").Value)) & """>查看该会员所有供求信息</a>[共<span class=""ClassTitle14""><font face=""Verdana, Arial, Helvetica, sans-serif"">" & CountInfo(rslist.Fields("I_userid").Value, True) & "</font></span>条]</div>"
            str = str & vbCrLf & "<div style=""float:right;padding-right:10px;padding-top:5px;"">" & GetMemberTypeLogo(rslist.Fields("M_Habitus").Value) & "</div>"
            str = str & vbCrLf & "</div>"
            str = str & vbCrLf & "</td>"
            str = str & vbCrLf & "<td style=""width:21%""><div align=""center"">"
            str = str & vbCrLf & "" & HtmlText(rslist.Fields("M_Province").Value) & "·" & HtmlText(rslist.Fields("M_city").Value) & ""
            str = str & vbCrLf & "</div></td>"
            ' Online status is filled in on the client by a script requested per member id.
            str = str & vbCrLf & "<td style=""width:17%""><script type=""Text/JavaScript"" src=""../Include/online.aspx?Aseanec_userid=" & rslist.Fields("M_userid").Value & """></script></td>"
            str = str & vbCrLf & "</tr>"
            rslist.MoveNext()
        Next
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""height:27"" colspan=""5""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        str = str & vbCrLf & "<tr>"
        str = str & vbCrLf & "<td style=""width:7%""><div align=""center"">"
        str = str & vbCrLf & "<input type=""submit"" name=""Submit"" value=""对比"" onclick=""location.href='than.aspx'"" />"
        str = str & vbCrLf & "</div></td>"
        str = str & vbCrLf & "<td style=""width:52%"" class=""Font14b"">请选择要对比的产品</td>"
        str = str & vbCrLf & "<td style=""width:21%""><div align=""center""></div></td>"
        str = str & vbCrLf & "<td style=""width:3%"" valign=""top""><img src=""" & SiteUrl & "/" & SkinPath & "/gojump01.gif"" width=""16"" height=""16"" /></td>"
        str = str & vbCrLf & "<td style=""width:17%""><a href=""index.html"">返回到商业机会首页</a></td>"
        str = str & vbCrLf & "</tr>"
        str = str & vbCrLf & "</table></td>"
        str = str & vbCrLf & "</tr></form>"
        str = str & vbCrLf & "</table>"
        Return str
    End Function

    <PageTag("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            ' Counts every matching row across all pages, not just the rows on the current page.
            Return rslist.RecordCount
        End Get
    End Property

    <PageTag("分页")> _
    Protected Function Pagination() As String
        ' Builds the pager from the page count, total records and page size of rslist. The format
        ' placeholders {0} to {3} are filled by ClientPagination.
        Return ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    ''' <summary>
    ''' Overrides the base page's company source. It picks companies with C_tjunit=1 whose
    ''' C_ProductsSClas list contains the current small class, higher M_Habitus first. The commas
    ''' around the id in the LIKE pattern anchor the match. With SmallClassId 35, the list ",12,35,"
    ''' matches but ",135," does not. This requires the list to be stored with a leading and a
    ''' trailing comma.
    ''' </summary>
    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        Return DBMS.Execute("select top " & rowcount & " C.C_name,C.C_mb,C.id,C.c_userid,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_tjunit=1 and C.C_ProductsSClas like '%," & SmallClassId & ",%' order by M.M_Habitus desc, C.id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Function

    <PageTag()> _
    Protected ReadOnly Property InfoType() As Integer
        Get
            ' Reads the request directly rather than the I_Type field, so the value is available
            ' even before Page_Load has set that field.
            Return IsNull(Request("I_type"), 0)
        End Get
    End Property

    ''' <summary>
    ''' Turns Nothing and DBNull into an empty string, so null columns render as blank text instead
    ''' of raising an error.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ""
        ' Single quotes become &#39; as well, because GetHotInfo puts this text inside
        ' single-quoted title attributes, where a bare quote would end the attribute early.
        Return Server.HtmlEncode(Convert.ToString(value)).Replace("'", "&#39;")
    End Function

    ''' <summary>
    ''' Releases the list recordset and the shared connection. Any later call to RecordList,
    ''' RecordCount, Pagination, GetHotInfo or GetTopCompanyRecordset would then find them closed.
    ''' </summary>
    Protected Sub Page_Loaded()
        rslist.Close()
        rslist = Nothing
        DBMS.Close()
    End Sub

End Class
