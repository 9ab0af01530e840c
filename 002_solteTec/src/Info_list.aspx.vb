' Builds a paged, sortable listing of info records for one big class, joining each record to its
' member and company rows, and returns the page parts as HTML strings through members marked with
' PageTag. Page_Load runs first: it composes the SQL from the query string values I_type, view and
' page, opens a keyset read-only recordset, sets its page size and current page, and adds it to
' Recordsets. RecordList, RecordCount and Pagination then all read the shared rslist field, so
' they depend on Page_Load having run. RecordList also advances that cursor. Page_Loaded closes
' rslist and sets it to Nothing, so it has to come after every tag that reads it. The link and
' form builders reuse I_Type and BigClassId to highlight the current type and keep their URLs
' inside the same big class.
Imports solteTec.DBMS
Imports solteTec.AppFun
Imports solteTec.AppConst
Imports ADODB

Partial Public Class Info_list
    Inherits TempletPage

    ''' <summary>
    ''' Recordset holding the main listing. Page_Load opens it and positions it on the requested
    ''' page, RecordList reads and advances it, and Page_Loaded closes it and clears it.
    ''' </summary>
    Protected rslist As Recordset
    ''' <summary>
    ''' Info type taken from the request in Page_Load. 0 means no type filter, and InfoTypeLink
    ''' compares it with each button's type number to choose the highlighted image.
    ''' </summary>
    Protected I_Type As Integer

    Public Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim Sqlstr, sqlorder
        ' The inner joins drop any record that has no matching member and company row, and
        ' I_unit<>0 leaves out unit 0. Because the WHERE clause already exists at this point,
        ' every optional filter below is appended starting with " and".
        Sqlstr = "select  Asean_info.I_bigclassid,Asean_Member.M_online,Asean_Member.M_Habitus,Asean_Member.M_userid,Asean_info.I_pic,Asean_info.I_hits,Asean_info.I_userid,Asean_info.I_smallPic,Asean_info.I_title,Asean_info.I_paixu,Asean_info.I_company,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_Member.M_province,Asean_Member.M_city,Asean_Member.M_Habitus,Asean_info.I_fbtime,Asean_info.ID as ID FROM Asean_info INNER JOIN Asean_Member ON Asean_Member.M_Userid = Asean_info.I_Userid INNER JOIN Asean_Company ON Asean_Member.M_Userid = Asean_Company.C_Userid where I_unit<>0 and I_bigclassid=" & BigClassId

        ' A missing I_type falls back to 0 through IsNull. Only a positive value adds a type
        ' filter, so 0 or a negative value lists every type.
        I_Type = IsNull(Request("I_type"), 0)
        If I_Type > 0 Then
            Sqlstr = Sqlstr & " and I_type=" & I_Type
        End If

        ' When InfoDQTime is false, records whose I_JzTime is earlier than today are left out.
        ' Today is written as zero-padded yyyy.MM.dd text, so the string comparison follows
        ' calendar order only if I_JzTime uses the same layout.
        If Not InfoDQTime Then
            Sqlstr = Sqlstr & " and I_JzTime>='" & Date.Today.ToString("yyyy.MM.dd") & "'"
        End If

        Sqlstr = Sqlstr & " order by"
        ' The view value chooses the sort. A missing or unknown value falls to Case Else, which
        ' sorts by I_paixu, then M_Habitus, then record id, all descending.
        Select Case Request("view")
            Case "layer"                   '按会员级别
                sqlorder = " M_Habitus desc,I_FbTime desc"
            Case "date"                    '我是发布时间
                sqlorder = " I_FbTime desc"
            Case "hits"
                sqlorder = " I_hits desc"      '我是点击率
            Case Else
                sqlorder = "I_paixu desc,M_Habitus desc,Asean_info.id desc"
        End Select

        ' The " order by" added earlier has no trailing space, and the default clause has no
        ' leading space, so the space inserted here is what separates them.
        Sqlstr = Sqlstr & " " & sqlorder & ""
        ' A keyset cursor is requested because the paging code below and Pagination use PageSize,
        ' PageCount, AbsolutePage and RecordCount, and ADO paging needs a cursor that can report
        ' those values.
        rslist = Execute(Sqlstr, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        ' SiteListnum rows make up one page. RecordList stops after this many rows.
        rslist.PageSize = SiteListnum
        ' AbsolutePage is set only when at least one row exists, because an empty result has no
        ' page to move to.
        If Not rslist.EOF Then
            Dim pageNo As Integer = IsNull(Request("page"), 1)
            ' The requested page is clamped into range. For example, with 45 rows and 20 per page,
            ' PageCount is 3, so page=7 becomes 3, and page=0 or a negative value becomes 1.
            If pageNo > rslist.PageCount Then pageNo = rslist.PageCount
            If pageNo < 1 Then pageNo = 1
            rslist.AbsolutePage = pageNo
        End If
        Recordsets.Add(rslist)
    End Sub

    ''' <summary>
    ''' Renders six type buttons followed by two publish links. Each button links to page 1 of this
    ''' big class filtered by its own type, and it switches to the _b background image when I_Type
    ''' equals that type. The buttons appear in type order 1, 2, 4, 6, 3, 5, so a button's position
    ''' is not its type value.
    ''' </summary>
    <PageTag("商机类型链接")> _
    Protected Function InfoTypeLink() As String
        Dim strs As String = ""
        strs = strs & vbCrLf & "<table style=""height:30; width:100%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
        strs = strs & vbCrLf & "<tr>"
        ' When I_Type is 0 (no filter), no button gets the _b image.
        strs = strs & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 1, "_b", "") & ".gif)"">"
        strs = strs & vbCrLf & "<a href=""" & GetListUrl(BigClassId, Nothing, Nothing, 1, 1) & """ class=""Font14"">供应商机</a>"
        strs = strs & vbCrLf & "</td>"
        strs = strs & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 2, "_b", "") & ".gif)"">"
        strs = strs & vbCrLf & "<a href=""" & GetListUrl(BigClassId, Nothing, Nothing, 1, 2) & """ class=""Font14"">求购商机</a>"
        strs = strs & vbCrLf & "</td>"
        strs = strs & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 4, "_b", "") & ".gif)"">"
        strs = strs & vbCrLf & "<a href=""" & GetListUrl(BigClassId, Nothing, Nothing, 1, 4) & """ class=""Font14"">代理商机</a>"
        strs = strs & vbCrLf & "</td>"
        strs = strs & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 6, "_b", "") & ".gif)"">"
        strs = strs & vbCrLf & "<a href=""" & GetListUrl(BigClassId, Nothing, Nothing, 1, 6) & """ class=""Font14"">加工商机</a>"
        strs = strs & vbCrLf & "</td>"
        strs = strs & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 3, "_b", "") & ".gif)"">"
        strs = strs & vbCrLf & "<a href=""" & GetListUrl(BigClassId, Nothing, Nothing, 1, 3) & """ class=""Font14"">项目合作</a>"
        strs = strs & vbCrLf & "</td>"
        strs = strs & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & SiteUrl & "/" & SkinPath & "/Class_button" & IIf(I_Type = 5, "_b", "") & ".gif)"">"
        strs = strs & vbCrLf & "<a href=""" & GetListUrl(BigClassId, Nothing, Nothing, 1, 5) & """ class=""Font14"">库存产品</a>"
        strs = strs & vbCrLf & "</td>"
        strs = strs & vbCrLf & "<td align=""center""><table  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        strs = strs & vbCrLf & "<tr>"
        strs = strs & vbCrLf & "<td style=""width:20"" align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/pub_icon.gif"" width=""20"" height=""15"" /></td>"
        ' Both publish links go to the same user-area jump URL. They are relative to UserPath,
        ' whereas the images are built from SiteUrl.
        strs = strs & vbCrLf & "<td align=""center""><span class=""style7""><a href=""../" & UserPath & "/User_system_index.aspx?jumpurl=user_info_add.aspx""><font color=""#FFFFFF"">发布求购商机</font></a></span></td>"
        strs = strs & vbCrLf & "<td style=""width:10"" align=""center""></td>"
        strs = strs & vbCrLf & "<td style=""width:20"" align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/pub_icon.gif"" width=""20"" height=""15"" /></td>"
        strs = strs & vbCrLf & "<td align=""center""><span class=""style7""><a href=""../" & UserPath & "/User_system_index.aspx?jumpurl=user_info_add.aspx""><font color=""#FFFFFF"">发布供应商机</font></a></span></td>"
        strs = strs & vbCrLf & "</tr>"
        strs = strs & vbCrLf & "</table></td>"
        strs = strs & vbCrLf & "</tr>"
        strs = strs & vbCrLf & "</table>"
        Return strs
    End Function

    '==========================================================================================
    <PageTag("记录列表")> _
    Protected Function RecordList() As String
        ' Renders the current page of rslist as table rows inside a form that posts to than.aspx.
        ' Each row carries a checkbox holding the record id so records can be compared. Output
        ' starts from wherever the cursor stands, so a second call in the same request would begin
        ' after the rows already shown.
        Dim strs As String = ""
        strs = strs & vbCrLf & "<table style=""background-color:#FFFFFF; width:100%""  border=""0"" cellpadding=""3"" cellspacing=""1"">"
        strs = strs & vbCrLf & "<form name=""list"" method=""post"" action=""than.aspx"">"
        strs = strs & vbCrLf & "<tr style=""background-color:#E7E7E7"">"
        strs = strs & vbCrLf & "<td align=""center""><input type=""submit"" name=""Submit"" value=""对比"" onclick=""location.href='than.aspx'"" /></td>"
        strs = strs & vbCrLf & "<td align=""center""><input name=""itext"" type=""hidden""  size=""10"" /></td>"
        strs = strs & vbCrLf & "<td style=""height:24""><div align=""center""><font color=""#666666"">供求信息/公司</font></div></td>"
        strs = strs & vbCrLf & "<td><div align=""center""><font color=""#666666"">产品所在地</font></div></td>"
        strs = strs & vbCrLf & "<td><div align=""center"">"
        strs = strs & vbCrLf & "<div align=""center""><font color=""#666666"">" & SiteNameFW & "状态</font></div>"
        strs = strs & vbCrLf & "</div></td>"
        strs = strs & vbCrLf & "</tr>"
        Dim i As Integer = 0
        ' The loop stops at PageSize rows or at the end of the data, whichever comes first, so the
        ' last page can be shorter. i counts rows on this page only.
        While i < rslist.PageSize AndAlso Not rslist.EOF
            ' Rows alternate by i Mod 2: even rows get #f7f7f7 and odd rows get #ffffff. The row
            ' id "info" plus the record id is the value the checkbox passes to selectcolor.
            strs = strs & vbCrLf & "<tr style=""background-color:" & "#f7f7f7,#ffffff".Split(",")(i Mod 2) & """ id=""info" & rslist.Fields("id").Value & """>"
            ' Every checkbox shares the name "than", so the form posts all checked record ids
            ' under that one field.
            strs = strs & vbCrLf & "<td style=""width:7%"" align=""center""><input name=""than"" type=""checkbox"" id=""than"" value=""" & rslist.Fields("id").Value & """ onclick=""selectcolor(" & "info" & rslist.Fields("id").Value & ",this," & rslist.Fields("id").Value & ")"" /></td>"
            strs = strs & vbCrLf & "<td style=""width:16%"" align=""center""><table style=""height:110; width:110"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            strs = strs & vbCrLf & "<tr>"
            strs = strs & vbCrLf & "<td><table style=""height:75; width:75"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            strs = strs & vbCrLf & "<tr>"
            strs = strs & vbCrLf & "<td><table style=""background-color:#999999; height:75; width:75"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            strs = strs & vbCrLf & "<tr>"
            strs = strs & vbCrLf & "<td style=""background-color:#ffffff; height:100; width:100"" noWrap align=""middle"">"
            ' A null small picture shows a text placeholder in place of an image. Otherwise the
            ' file name is HTML-encoded before it goes into the src attribute under
            ' ../upload/info/.
            If IsNull(rslist.Fields("I_smallPic").Value) Then
                strs = strs & vbCrLf & "<font color=""#666666"">无图</font>"
            Else
                strs = strs & vbCrLf & "<a href=""" & GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & """><img src=""../upload/info/" & HtmlText(rslist.Fields("I_smallPic").Value) & """ width=""75"" height=""75"" border=""0"" /></a>"
            End If
            strs = strs & vbCrLf & "</td>"
            strs = strs & vbCrLf & "</tr>"
            strs = strs & vbCrLf & "</table></td>"
            strs = strs & vbCrLf & "</tr>"
            strs = strs & vbCrLf & "</table></td>"
            strs = strs & vbCrLf & "</tr>"
            strs = strs & vbCrLf & "</table>"
            strs = strs & vbCrLf & "</td>"
            strs = strs & vbCrLf & "<td style=""width:39%"">"
            strs = strs & vbCrLf & "<div style=""float:left; padding-left:1px;"">"
            ' The title goes through HtmlText, which converts the value with Convert.ToString
            ' first, so a DBNull title renders as empty text instead of failing.
            strs = strs & vbCrLf & "<a href=""" & GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & """ style=""font:14px;font-weight: bold;"">" & HtmlText(rslist.Fields("I_title").Value) & "</a>"
            strs = strs & vbCrLf & "<br>" & GetCompanyLink(rslist.Fields("M_Habitus").Value, rslist.Fields("c_id").Value, rslist.Fields("M_userid").Value, rslist.Fields("C_name").Value, 28, Nothing) & ""
            ' FormatDateTime with ShortDate follows the server's current culture, so the date
            ' pattern shown depends on that culture.
            strs = strs & vbCrLf & "<br><font color=""#999999"">Uptime:" & FormatDateTime(rslist.Fields("I_FBtime").Value, DateFormat.ShortDate) & " Hit:" & rslist.Fields("I_hits").Value & "</font>"
            strs = strs & vbCrLf & "<br>"
            ' The company name is URL-encoded with the request's content encoding and then
            ' HTML-encoded for the attribute, which builds a keyword search for that company. The
            ' count shown beside it comes from CountInfo for the record's I_userid.
            strs = strs & vbCrLf & "<a href=""search.aspx?keyword=" & HtmlText(System.Web.HttpUtility.UrlEncode(Convert.ToString(rslist.Fields("C_name").Value), Request.ContentEncoding)) & """>查看该会员所有供求信息</a>[共<span class=""ClassTitle14""><font face=""Verdana, Arial, Helvetica, sans-serif"">" & CountInfo(rslist.Fields("I_userid").Value, True) & "</font></span>条]"
            strs = strs & vbCrLf & "<div style=""float:right;padding-right:10px;padding-top:5px;"">" & GetMemberTypeLogo(rslist.Fields("M_Habitus").Value) & "</div>"
            strs = strs & vbCrLf & "</div>"
            strs = strs & vbCrLf & "</td>"
            strs = strs & vbCrLf & "<td style=""width:21%""><div align=""center"">"
            strs = strs & vbCrLf & "" & HtmlText(rslist.Fields("M_Province").Value) & "·" & HtmlText(rslist.Fields("M_city").Value) & ""
            strs = strs & vbCrLf & "</div></td>"
            ' The online-status cell is filled in the browser by a script loaded from online.aspx
            ' with this member's user id, so each row on the page adds one more request.
            strs = strs & vbCrLf & "<td style=""width:17%""><script type=""Text/JavaScript"" src=""../Include/online.aspx?Dallerio_userid=" & rslist.Fields("M_userid").Value & """></script></td>"
            strs = strs & vbCrLf & "</tr>"
            i += 1
            ' Moving forward here is what advances the loop. Without it, the same record would
            ' repeat until PageSize rows were written.
            rslist.MoveNext()
        End While
        ' The footer row spans the five columns of the header and repeats the compare button below
        ' the list.
        strs = strs & vbCrLf & "<tr>"
        strs = strs & vbCrLf & "<td style=""height:27"" colspan=""5""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        strs = strs & vbCrLf & "<tr>"
        strs = strs & vbCrLf & "<td style=""width:7%""><div align=""center"">"
        strs = strs & vbCrLf & "<input type=""submit"" name=""Submit"" value=""对比"" onclick=""location.href='than.aspx'"" />"
        strs = strs & vbCrLf & "</div></td>"
        strs = strs & vbCrLf & "<td style=""width:52%"" class=""Font14b"">请选择要对比的产品</td>"
        strs = strs & vbCrLf & "<td style=""width:21%""><div align=""center""></div></td>"
        strs = strs & vbCrLf & "<td style=""width:3%"" valign=""top""><img src=""" & SiteUrl & "/" & SkinPath & "/gojump01.gif"" width=""16"" height=""16"" /></td>"
        strs = strs & vbCrLf & "<td style=""width:17%""><a href=""index.html"">返回到商业机会首页</a></td>"
        strs = strs & vbCrLf & "</tr>"
        strs = strs & vbCrLf & "</table></td>"
        strs = strs & vbCrLf & "</tr></form>"
        strs = strs & vbCrLf & "</table>"
        Return strs
    End Function

    ''' <summary>
    ''' Total number of rows matching the query across all pages, not just the current one. It reads
    ''' rslist, so it is only valid after Page_Load and before Page_Loaded.
    ''' </summary>
    <PageTag("记录总数")> _
    Protected ReadOnly Property RecordCount() As Integer
        Get
            Return rslist.RecordCount
        End Get
    End Property

    ''' <summary>
    ''' Passes page count, record count and page size to ClientPagination. In the text template, {0}
    ''' labels the page count, {1} the current page, {2} the total records and {3} the rows per
    ''' page.
    ''' </summary>
    <PageTag("分页")> _
    Protected Function Pagination() As String
        Return ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    ''' <summary>
    ''' Builds four sort links for this big class whose view values (default, layer, date and hits)
    ''' line up with the Select Case in Page_Load. "default" is not a Case label, so it reaches Case
    ''' Else, exactly as a missing view would.
    ''' </summary>
    <PageTag("视图链接")> _
    Protected Function ViewLink() As String
        Dim strs As String = ""
        strs = strs & vbCrLf & "<table style=""width:100%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strs = strs & vbCrLf & "<tr>"
        strs = strs & vbCrLf & "<td style=""width:7%"" valign=""bottom""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        strs = strs & vbCrLf & "<td style=""width:16%""><a href=""" & GetListUrl(BigClassId, Nothing, "default", Nothing, Nothing) & """>默认排序</a></td>"
        strs = strs & vbCrLf & "<td style=""width:5%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strs = strs & vbCrLf & "<td style=""width:20%""><a href=""" & GetListUrl(BigClassId, Nothing, "layer", Nothing, Nothing) & """>按会员级别</a></td>"
        strs = strs & vbCrLf & "<td style=""width:6%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strs = strs & vbCrLf & "<td style=""width:19%""><a href=""" & GetListUrl(BigClassId, Nothing, "date", Nothing, Nothing) & """>按发布时间</a></td>"
        strs = strs & vbCrLf & "<td style=""width:6%""><div align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strs = strs & vbCrLf & "<td style=""width:21%""><a href=""" & GetListUrl(BigClassId, Nothing, "hits", Nothing, Nothing) & """>按活跃数</a></td>"
        strs = strs & vbCrLf & "</tr>"
        strs = strs & vbCrLf & "</table>"
        Return strs
    End Function

    ''' <summary>
    ''' Renders a GET form that posts to search.aspx. The time select appears only when InfoDQTime
    ''' is false, the same condition under which Page_Load hides expired records. The industry
    ''' options come from GetBigClassOptions given BigClassId. The type select always preselects
    ''' type 1, whatever I_Type is.
    ''' </summary>
    <PageTag("搜索表单")> _
    Protected Function SearchForm() As String
        Dim strs As String = ""
        strs = strs & vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strs = strs & vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        strs = strs & vbCrLf & "<tr>"
        strs = strs & vbCrLf & "<td style=""height:46; width:70"" align=""center""><img src=""" & SiteUrl & "/" & SkinPath & "/search.jpg"" width=""105"" height=""37"" /></td>"
        strs = strs & vbCrLf & "<td style=""width:166"" align=""center""><input name=""keyword"" type=""text"" id=""keyword"" size=""25"" /></td>"
        If Not InfoDQTime Then
            strs = strs & vbCrLf & "<td style=""width:138"" align=""center""><select name=""postTime"" value=""0"">"
            strs = strs & vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            strs = strs & vbCrLf & "<option value=""1"">显示今日最新</option>"
            strs = strs & vbCrLf & "<option value=""3"">显示最近3天</option>"
            strs = strs & vbCrLf & "<option value=""5"">显示最近5天</option>"
            strs = strs & vbCrLf & "<option value=""7"">显示最近7天</option>"
            strs = strs & vbCrLf & "<option value=""10"">显示最近10天</option>"
            strs = strs & vbCrLf & "<option value=""30"">显示最近30天</option>"
            strs = strs & vbCrLf & "<option value=""60"">显示最近60天</option>"
            strs = strs & vbCrLf & "<option value=""180"">显示最近半年</option>"
            strs = strs & vbCrLf & "</select></td>"
        End If
        strs = strs & vbCrLf & "<td style=""width:154"" align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        strs = strs & vbCrLf & "<option value="""">搜索所有行业...</option>"
        strs = strs & vbCrLf & GetBigClassOptions(BigClassId) & ""
        strs = strs & vbCrLf & "</select></td>"
        strs = strs & vbCrLf & "<td style=""width:107"" align=""center""><select name=""I_type"" id=""I_type"">"
        strs = strs & vbCrLf & "<option value=""1"" selected=""selected"">供应信息</option>"
        strs = strs & vbCrLf & "<option value=""2"">求购信息</option>"
        strs = strs & vbCrLf & "<option value=""3"">合作信息</option>"
        strs = strs & vbCrLf & "<option value=""4"">代理信息</option>"
        strs = strs & vbCrLf & "<option value=""5"">库存信息</option>"
        strs = strs & vbCrLf & "<option value=""6"">加工信息</option>"
        strs = strs & vbCrLf & "</select></td>"
        strs = strs & vbCrLf & "<td style=""width:67"" align=""center""><input type=""image"" class=""font14"" src=""" & SiteUrl & "/" & SkinPath & "/search02.jpg"" width=""48"" height=""21"" /></td>"
        strs = strs & vbCrLf & "</tr>"
        strs = strs & vbCrLf & "</form>"
        strs = strs & vbCrLf & "</table>"
        Return strs
    End Function

    '热门供求
    <PageTag()> _
    Protected Function GetHotInfo(Optional ByVal rowcount As Integer = 20)
        ' Lists up to rowcount records of this big class whose I_unit is 3, with 20 as the
        ' default. Because the filter fixes I_unit at 3, ordering by it has no effect and the list
        ' is effectively sorted by I_hits descending. The left join keeps records that have no
        ' company row; their company columns come back null. Unlike the main list, this opens its
        ' own recordset and has no paging.
        Dim rs, sqlstr1, strs
        ' rowcount is an Integer, so TOP always gets a number. A value of 0 produces a table with
        ' no rows.
        sqlstr1 = "select top " & rowcount & " I_title,I_userid,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_info.id FROM Asean_info left JOIN Asean_Company ON (Asean_info.I_Userid = Asean_Company.C_Userid) where I_unit=3 and Asean_info.I_bigclassid=" & BigClassId
        If Not InfoDQTime Then
            ' This is the same expiry rule and date text as the main list, so hot records and
            ' listed records agree on what counts as expired.
            sqlstr1 = sqlstr1 & " and I_JzTime>='" & Date.Today.ToString("yyyy.MM.dd") & "'"
        End If
        sqlstr1 = sqlstr1 & " order by Asean_info.I_unit desc,Asean_info.I_hits desc"
        rs = Execute(sqlstr1, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
        strs = "<table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        Do While Not rs.eof
            strs = strs & "<tr>" & vbCrLf
            strs = strs & "<td style='width:9%'><div align='center'><img src='../images/C_YD.gif' /></div></td>" & vbCrLf
            strs = strs & "<td style='height:24; width:91%'>"
            ' The text is cut to 28 characters before encoding, so the cut never splits an
            ' HTML entity. The attribute uses single quotes, so apostrophes become &#39;.
            strs = strs & "<a href='" & GetDetailUrl(rs("id").Value, Nothing, Nothing, True) & "' style='font:12px;' title='" & HtmlText(rs("I_title").Value).Replace("'", "&#39;") & "'>" & HtmlText(FixedLenText(rs("I_title").Value, 28, "…")) & "</a></td>" & vbCrLf
            strs = strs & "</tr>" & vbCrLf
            strs = strs & "<tr>" & vbCrLf
            strs = strs & "<td style='height:21'>&nbsp;</td>" & vbCrLf
            strs = strs & "<td valign='top'>" & vbCrLf
            ' The company anchor is turned grey by rewriting its opening "<a href" text. If
            ' GetCompanyHyperlink returns markup without that exact text, it passes through
            ' unchanged.
            strs = strs & GetCompanyHyperlink(rs("C_id").Value, rs("I_userid").Value, rs("C_Name").Value, 28, False).Replace("<a href", "<a style='color:#999999' href") & vbCrLf
            strs = strs & "</font></td>" & vbCrLf
            strs = strs & "</tr>" & vbCrLf
            rs.Movenext()
        Loop
        strs = strs & "</table>" & vbCrLf
        Return strs
    End Function

    ''' <summary>
    ''' Counts the visible records in one small class, using the same I_Unit&lt;&gt;0 and expiry
    ''' rules as the main listing. The {0} and {1:yyyy-MM-dd} items are composite-format
    ''' placeholders for the values passed after sqlstr. When InfoDQTime is true, the {1} item is
    ''' not in the text and Date.Today goes unused.
    ''' </summary>
    Protected Overrides Function GetSmallClassCount(ByVal smallClassId As Integer) As Integer
        Dim sqlstr As String = "select count(id) as InfoCount from Asean_info where I_smallclassId={0} and I_Unit<>0 "
        If Not InfoDQTime Then
            sqlstr = sqlstr & " and I_JzTime>='{1:yyyy-MM-dd}'"
        End If
        Return ExecScalar(sqlstr, smallClassId, Date.Today)
    End Function

    ''' <summary>
    ''' Returns up to rowcount companies with C_tjunit=1 whose C_ProductsBClas contains this big
    ''' class id between commas, best M_Habitus first and then newest id. Because the pattern is
    ''' '%,id,%', the stored list needs commas on both sides of each id. For example, ",3,12,"
    ''' matches big class 12 but not 2.
    ''' </summary>
    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        Return Execute("select top " & rowcount & " C.C_name,C.C_mb,C.id,C.c_userid,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_tjunit=1 and C.C_ProductsBClas like '%," & BigClassId & ",%' order by M.M_Habitus desc, C.id desc", CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockReadOnly)
    End Function

    ''' <summary>
    ''' Reads I_type from the request on every access instead of using the I_Type field, so it gives
    ''' the same value even when read before Page_Load has run.
    ''' </summary>
    <PageTag()> _
    Protected ReadOnly Property InfoType() As Integer
        Get
            Return IsNull(Request("I_type"), 0)
        End Get
    End Property

    ''' <summary>
    ''' Releases the listing recordset and then calls the base page's Close. After this runs, rslist
    ''' is Nothing, so RecordList, RecordCount and Pagination can no longer be used.
    ''' </summary>
    Protected Sub Page_Loaded()
        rslist.Close()
        rslist = Nothing
        Close()
    End Sub

    ''' <summary>
    ''' Converts any field value with Convert.ToString before HTML-encoding it, so DBNull and
    ''' Nothing become an empty string and numbers are written in the current culture.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function
End Class
