Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Info_search : Inherits solteTec.TempletPage

    ''' <summary>
    ''' Shared by every rendering member below. Page_Load opens it and sets its page, RecordList
    ''' advances it row by row, and Page_Loaded closes it and sets it to Nothing.
    ''' </summary>
    Protected rslist As ADODB.Recordset

    Public Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim Dinfo, province, City, C_mode, postTime
        Dim Keyord, SqlKeyord, Orderstr, soinfo
        ' Request("keyword") looks in the query string, form, cookies and server variables. The
        ' Keyword property reads only the query string, so the filter and the echoed text can come
        ' from different sources.
        Keyord = AppFun.IsNull(Request("keyword"), "")
        ' Removing %, _, [ and ] stops the user's text from acting as LIKE wildcards, so each term
        ' is matched as literal text inside the '%…%' pattern built below.
        Keyord = Keyord.Replace("%", "").Replace("_", "").Replace("[", "").Replace("]", "")
        ' Seeding with a clause that is always true means every term can be appended with a
        ' leading AND. An empty keyword leaves just this harmless clause.
        SqlKeyord = " AND 1=1"
        ' Spaces, plus signs and commas all split terms, and each term gets its own ANDed clause.
        ' For "steel, pipe" the pieces are "steel", "" and "pipe". The empty piece is skipped, so
        ' a row must contain both words, each in any of the title, user id, keyword or
        ' company-name columns.
        For Each s As String In Keyord.Split(" "c, "+"c, ","c)
            If String.IsNullOrEmpty(s) Then
                Continue For
            End If
            ' Doubling single quotes keeps a term such as O'Neil inside its SQL string literal.
            s = s.Replace("'", "''")
            SqlKeyord = SqlKeyord & " AND (Asean_info.I_title like '%" & s & "%' or Asean_info.I_Userid" _
             & " like '%" & s & "%' or  Asean_info.I_Keyword like '%" & s & "%' or Asean_Company.c_name" _
             & " like '%" & s & "%')"
        Next
        Dinfo = Request("Dinfo") : province = Request("province") : City = Request("city")
        C_mode = Trim(Request("C_Mode"))
        ' A missing postTime falls to IsNull's default of 0, and any value of 0 or less becomes
        ' 520 days. That is the same value as the search form's first option.
        postTime = AppFun.IsNull(Request("postTime"), 0)
        If postTime <= 0 Then postTime = 520
        soinfo = "SELECT Asean_info.I_pic,Asean_info.I_smallpic,Asean_info.I_title,Asean_info.I_userid,Asean_info.I_hits,Asean_Company.C_name,Asean_info.I_paixu,Asean_Company.id as c_id,Asean_Company.C_name,Asean_Company.C_mb,Asean_Member.M_province,Asean_Member.M_userid,M_Habitus,Asean_Member.M_city,Asean_info.I_fbtime,Asean_info.ID as ID FROM Asean_info INNER JOIN Asean_Member ON Asean_Member.M_Userid = Asean_info.I_Userid INNER JOIN Asean_Company ON Asean_Member.M_Userid = Asean_Company.C_Userid where I_unit<>0"
        soinfo = soinfo & SqlKeyord
        ' The lower bound is today minus postTime days. With postTime=7, only listings posted in
        ' the last seven days remain. The date is written as a string in the server culture's
        ' short date format, so the database must parse that format.
        soinfo = soinfo & " and I_FbTime>='" & FormatDateTime(Date.Today.AddDays(-postTime), DateFormat.ShortDate) & "'"
        ' CInt converts Dinfo before it reaches the SQL, so only an integer is appended. Text that
        ' is not numeric makes CInt throw rather than run the query.
        If Not AppFun.IsNull(Dinfo) Then soinfo = soinfo & " and I_BigClassId=" & CInt(Dinfo)
        ' InfoType comes from the query-string I_type. It defaults to 0, which means no type
        ' filter.
        If InfoType > 0 Then soinfo = soinfo & " and I_Type=" & InfoType
        If Not AppFun.IsNull(province) Then soinfo = soinfo & " and Asean_Member.M_province='" & Replace(province, "'", "''") & "'"
        If Not AppFun.IsNull(City) Then soinfo = soinfo & " and Asean_Member.M_city='" & Replace(City, "'", "''") & "'"
        ' When AppConst.InfoDQTime is False, rows whose I_JzTime is earlier than today are
        ' excluded. This is the same flag that decides whether SearchForm shows the postTime
        ' select.
        If Not AppConst.InfoDQTime Then soinfo = soinfo & "  and I_JzTime>='" & FormatDateTime(Date.Today, DateFormat.ShortDate) & "'"
        ' Only the fixed strings below ever reach ORDER BY. A missing view value, an unknown one,
        ' or the "default" sent by ViewLink all take Case Else.
        Orderstr = Request("view")
        Select Case Orderstr
            Case "layer"
                Orderstr = " M_Habitus desc"
            Case "date"
                Orderstr = " I_FbTime desc"
            Case "hits"
                Orderstr = " I_hits desc"
            Case Else
                Orderstr = " I_paixu desc,M_Habitus desc,id desc"
        End Select
        soinfo = soinfo & " ORDER BY " & Orderstr
        ' A keyset, read-only cursor is what lets PageSize, AbsolutePage, RecordCount and
        ' PageCount be used on this recordset.
        rslist = DBMS.Execute(soinfo, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        rslist.PageSize = AppConst.SiteListnum
        ' AbsolutePage is set only when rows exist, because an empty recordset has no page to move
        ' to. Without a page value it defaults to 1. After this, the cursor sits on the first row
        ' of the requested page, which is where RecordList starts reading.
        If Not rslist.EOF Then rslist.AbsolutePage = AppFun.IsNull(Request("page"), 1)
        Recordsets.Add(rslist)
    End Sub

    ''' <summary>
    ''' Builds six type tabs in the order 1, 2, 4, 6, 3, 5. The tab whose number equals InfoType
    ''' gets the "_b" background image. For example, with I_type=2 only the second tab is
    ''' highlighted. Each link carries only the keyword, the type and page=1, so the industry,
    ''' region, time and sort filters are dropped. The two publish links on the right both point to
    ''' the same user_info_add page.
    ''' </summary>
    <PageTag("商机类型链接", Nothing)> Protected Function InfoTypeLink() As String
        Dim strPut As String = ""
        strPut = strPut & vbCrLf & "<table style=""height:30; width:100%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
        strPut = strPut & vbCrLf & "<tr>"
        strPut = strPut & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/Class_button" & IIf(InfoType = 1, "_b", "") & ".gif)"">"
        strPut = strPut & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&I_type=1&page=1"" class=""Font14"">供应商机</a>"
        strPut = strPut & vbCrLf & "</td>"
        strPut = strPut & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/Class_button" & IIf(InfoType = 2, "_b", "") & ".gif)"">"
        strPut = strPut & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&I_type=2&page=1"" class=""Font14"">求购商机</a>"
        strPut = strPut & vbCrLf & "</td>"
        strPut = strPut & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/Class_button" & IIf(InfoType = 4, "_b", "") & ".gif)"">"
        strPut = strPut & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&I_type=4&page=1"" class=""Font14"">代理商机</a>"
        strPut = strPut & vbCrLf & "</td>"
        strPut = strPut & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/Class_button" & IIf(InfoType = 6, "_b", "") & ".gif)"">"
        strPut = strPut & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&I_type=6&page=1"" class=""Font14"">加工商机</a>"
        strPut = strPut & vbCrLf & "</td>"
        strPut = strPut & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/Class_button" & IIf(InfoType = 3, "_b", "") & ".gif)"">"
        strPut = strPut & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&I_type=3&page=1"" class=""Font14"">项目合作</a>"
        strPut = strPut & vbCrLf & "</td>"
        strPut = strPut & vbCrLf & "<td align=""center"" style=""width:79; background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/Class_button" & IIf(InfoType = 5, "_b", "") & ".gif)"">"
        strPut = strPut & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&I_type=5&page=1"" class=""Font14"">库存产品</a>"
        strPut = strPut & vbCrLf & "</td>"
        strPut = strPut & vbCrLf & "<td align=""center""><table  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        strPut = strPut & vbCrLf & "<tr>"
        strPut = strPut & vbCrLf & "<td style=""width:20"" align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/pub_icon.gif"" width=""20"" height=""15"" /></td>"
        strPut = strPut & vbCrLf & "<td align=""center""><span class=""style7""><a href=""../" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=user_info_add.aspx""><font color=""#FFFFFF"">发布求购商机</font></a></span></td>"
        strPut = strPut & vbCrLf & "<td style=""width:10"" align=""center""></td>"
        strPut = strPut & vbCrLf & "<td style=""width:20"" align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/pub_icon.gif"" width=""20"" height=""15"" /></td>"
        strPut = strPut & vbCrLf & "<td align=""center""><span class=""style7""><a href=""../" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=user_info_add.aspx""><font color=""#FFFFFF"">发布供应商机</font></a></span></td>"
        strPut = strPut & vbCrLf & "</tr>"
        strPut = strPut & vbCrLf & "</table></td>"
        strPut = strPut & vbCrLf & "</tr>"
        strPut = strPut & vbCrLf & "</table>"
        Return strPut
    End Function

    ''' <summary>
    ''' Emits a GET form back to search.aspx. Its field names match the request parameters Page_Load
    ''' reads: keyword, postTime, Dinfo and I_type. The keyword is echoed through HtmlEncode so it
    ''' cannot break the input's value attribute. The postTime choices appear only when
    ''' AppConst.InfoDQTime is False. The type select always marks option 1 as selected, whatever
    ''' InfoType currently is.
    ''' </summary>
    <PageTag("搜索表单", Nothing)> Protected Function SearchForm() As String
        Dim strPut As String = ""
        strPut = strPut & vbCrLf & "<table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strPut = strPut & vbCrLf & "<form action=""search.aspx"" method=""get"" name=""myform"" onsubmit=""return check()"">"
        strPut = strPut & vbCrLf & "<tr>"
        strPut = strPut & vbCrLf & "<td style=""height:46; width:70"" align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search.jpg"" width=""105"" height=""37"" /></td>"
        strPut = strPut & vbCrLf & "<td style=""width:166"" align=""center""><input name=""keyword"" type=""text"" value=""" & Server.HtmlEncode(Keyword) & """ size=""25"" /></td>"
        If Not AppConst.InfoDQTime Then
            strPut = strPut & vbCrLf & "<td style=""width:138"" align=""center""><select name=""postTime"" value=""0"">"
            strPut = strPut & vbCrLf & "<option value=""520"" selected=""selected"">显示所有未过期</option>"
            strPut = strPut & vbCrLf & "<option value=""1"">显示今日最新</option>"
            strPut = strPut & vbCrLf & "<option value=""3"">显示最近3天</option>"
            strPut = strPut & vbCrLf & "<option value=""5"">显示最近5天</option>"
            strPut = strPut & vbCrLf & "<option value=""7"">显示最近7天</option>"
            strPut = strPut & vbCrLf & "<option value=""10"">显示最近10天</option>"
            strPut = strPut & vbCrLf & "<option value=""30"">显示最近30天</option>"
            strPut = strPut & vbCrLf & "<option value=""60"">显示最近60天</option>"
            strPut = strPut & vbCrLf & "<option value=""180"">显示最近半年</option>"
            strPut = strPut & vbCrLf & "</select></td>"
        End If
        strPut = strPut & vbCrLf & "<td style=""width:154"" align=""center""><select name=""Dinfo"" id=""Dinfo"">"
        strPut = strPut & vbCrLf & "<option value="""">搜索所有行业...</option>"
        ' The industry options come from AppFun.GetBigClassOptions for BigClassId. The empty first
        ' option sends an empty Dinfo, which skips the I_BigClassId filter.
        strPut = strPut & vbCrLf & AppFun.GetBigClassOptions(BigClassId) & ""
        strPut = strPut & vbCrLf & "</select></td>"
        strPut = strPut & vbCrLf & "<td style=""width:107"" align=""center""><select name=""I_type"" id=""I_type"">"
        strPut = strPut & vbCrLf & "<option value=""1"" selected=""selected"">供应信息</option>"
        strPut = strPut & vbCrLf & "<option value=""2"">求购信息</option>"
        strPut = strPut & vbCrLf & "<option value=""3"">合作信息</option>"
        strPut = strPut & vbCrLf & "<option value=""4"">代理信息</option>"
        strPut = strPut & vbCrLf & "<option value=""5"">库存信息</option>"
        strPut = strPut & vbCrLf & "<option value=""6"">加工信息</option>"
        strPut = strPut & vbCrLf & "</select></td>"
        strPut = strPut & vbCrLf & "<td style=""width:67"" align=""center""><input type=""image"" class=""font14"" src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/search02.jpg"" width=""48"" height=""21"" /></td>"
        strPut = strPut & vbCrLf & "</tr>"
        strPut = strPut & vbCrLf & "</form>"
        strPut = strPut & vbCrLf & "</table>"
        Return strPut
    End Function

    ''' <summary>
    ''' Emits four sort links whose view values match the Select Case in Page_Load. "default" has no
    ''' case of its own and falls to the combined I_paixu, M_Habitus, id order. Each link keeps only
    ''' the keyword and resets to page 1.
    ''' </summary>
    <PageTag("视图链接", Nothing)> Protected Function ViewLink() As String
        Dim strPut As String = ""
        strPut = strPut & vbCrLf & "<table style=""width:100%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
        strPut = strPut & vbCrLf & "<tr>"
        strPut = strPut & vbCrLf & "<td style=""width:7%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /> </div></td>"
        strPut = strPut & vbCrLf & "<td style=""width:16%""><a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&view=default&page=1"">默认排序</a></td>"
        strPut = strPut & vbCrLf & "<td style=""width:5%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strPut = strPut & vbCrLf & "<td style=""width:20%""><a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&view=layer&page=1"">按会员级别</a></td>"
        strPut = strPut & vbCrLf & "<td style=""width:6%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strPut = strPut & vbCrLf & "<td style=""width:19%""><a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&view=date&page=1"">按发布时间</a></td>"
        strPut = strPut & vbCrLf & "<td style=""width:6%""><div align=""center""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/icon_paixu.gif"" width=""9"" height=""12"" /></div></td>"
        strPut = strPut & vbCrLf & "<td style=""width:21%""><a href=""search.aspx?keyword=" & Server.UrlEncode(Keyword) & "&view=hits&page=1"">按活跃数</a></td>"
        strPut = strPut & vbCrLf & "</tr>"
        strPut = strPut & vbCrLf & "</table>"
        Return strPut
    End Function

    ''' <summary>
    ''' Renders at most PageSize rows, starting from wherever rslist currently sits, and stops early
    ''' at EOF. It moves the cursor forward as it goes. A second call in the same request would
    ''' therefore find no rows left. Checked boxes named "than" post the listing ids to than.aspx
    ''' for comparison.
    ''' </summary>
    <PageTag("记录列表", Nothing)> Protected Function RecordList() As String
        Dim i
        Dim strPut As String = ""
        strPut = strPut & vbCrLf & "<table style=""background-color:#FFFFFF; width:100%""  border=""0"" cellpadding=""3"" cellspacing=""1"">"
        strPut = strPut & vbCrLf & "<form name=""list"" method=""post"" action=""than.aspx"">"
        strPut = strPut & vbCrLf & "<tr style=""background-color:#E7E7E7"">"
        strPut = strPut & vbCrLf & "<td align=""center""><input type=""submit"" name=""Submit"" value=""对比"" onclick=""location.href='than.aspx'"" /></td>"
        strPut = strPut & vbCrLf & "<td align=""center""><input name=""itext"" type=""hidden""  size=""10"" /></td>"
        strPut = strPut & vbCrLf & "<td style=""height:24""><div align=""center""><font color=""#666666"">供求信息/公司</font></div></td>"
        strPut = strPut & vbCrLf & "<td><div align=""center""><font color=""#666666"">产品所在地</font></div></td>"
        strPut = strPut & vbCrLf & "<td><div align=""center"">"
        strPut = strPut & vbCrLf & "<div align=""center""><font color=""#666666"">" & AppConst.SiteNameFW & "状态</font></div>"
        strPut = strPut & vbCrLf & "</div></td>"
        strPut = strPut & vbCrLf & "</tr>"
        i = 0
        ' The i counter is what limits output to one page. Without it, the loop would run on
        ' through every later page until EOF.
        Do While i < rslist.PageSize And Not rslist.EOF
            ' i Mod 2 picks alternating row colours: i=0 gives #ffffff and i=1 gives #f7f7f7. The
            ' "info" plus listing id is the row element that the checkbox passes to selectcolor.
            ' "id" here is the Asean_info ID, since the company id is aliased to c_id in the
            ' SELECT.
            strPut = strPut & vbCrLf & "<tr style=""background-color:" & "#ffffff,#f7f7f7".Split(",")(i Mod 2) & """ id=""info" & rslist.Fields("id").Value & """>"
            strPut = strPut & vbCrLf & "<td style=""width:7%"" align=""center""><input name=""than"" type=""checkbox"" id=""than"" value=""" & rslist.Fields("id").Value & """ onclick=""selectcolor(info" & rslist.Fields("id").Value & ",this," & rslist.Fields("id").Value & ")"" /></td>"
            strPut = strPut & vbCrLf & "<td style=""width:16%"" align=""center""><table style=""height:110; width:110"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            strPut = strPut & vbCrLf & "<tr>"
            strPut = strPut & vbCrLf & "<td><table style=""height:75; width:75"" border=""0"" cellpadding=""0"" cellspacing=""0"">"
            strPut = strPut & vbCrLf & "<tr>"
            strPut = strPut & vbCrLf & "<td><table style=""background-color:#999999; height:75; width:75"" border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            strPut = strPut & vbCrLf & "<tr>"
            strPut = strPut & vbCrLf & "<td style=""background-color:#ffffff; height:100; width:100"" noWrap align=""center"">"
            ' When I_smallPic is empty, a no-picture label is shown. Otherwise the 75×75 thumbnail
            ' from ../upload/info/ links to the detail URL with ".html" appended.
            If AppFun.IsNull(rslist.Fields("I_smallPic").Value) Then
                strPut = strPut & vbCrLf & "<font color=""#666666"">无图</font>"
            Else
                strPut = strPut & vbCrLf & "<a href=""" & AppFun.GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & ".html""><img src=""../upload/info/" & rslist.Fields("I_smallPic").Value & """ width=""75"" height=""75"" border=""0"" /></a>"
            End If
            strPut = strPut & vbCrLf & "</td>"
            strPut = strPut & vbCrLf & "</tr>"
            strPut = strPut & vbCrLf & "</table></td>"
            strPut = strPut & vbCrLf & "</tr>"
            strPut = strPut & vbCrLf & "</table></td>"
            strPut = strPut & vbCrLf & "</tr>"
            strPut = strPut & vbCrLf & "</table></td>"
            strPut = strPut & vbCrLf & "<td style=""width:39%"">"
            strPut = strPut & vbCrLf & "<div style=""float:left; padding-left:1px;"">"
            ' The title is cut to 34 characters with an ellipsis before Highlight is applied with
            ' the query-string Keyword. A match that crosses the cut-off point can therefore be
            ' only partly marked.
            strPut = strPut & vbCrLf & "<a href=""" & AppFun.GetDetailUrl(rslist.Fields("id").Value, Nothing, Nothing, True) & """ style=""font:14px;font-weight: bold;"">" & Highlight(AppFun.FixedLenText(rslist.Fields("I_title").Value, 34, "…"), Keyword) & "</a>"
            strPut = strPut & vbCrLf & "<br>" & GetCompanyLink(rslist.Fields("M_Habitus").Value, rslist.Fields("c_id").Value, rslist.Fields("M_userid").Value, rslist.Fields("C_name").Value, 36, Keyword) & ""
            strPut = strPut & vbCrLf & "<br><font color=""#999999"">Uptime:" & FormatDateTime(rslist.Fields("I_FBtime").Value, DateFormat.ShortDate) & " Hit:" & rslist.Fields("I_hits").Value & "</font>"
            strPut = strPut & vbCrLf & "<br>"
            ' The link re-runs this search using the company name as the keyword. The bracketed
            ' count comes from AppFun.CountInfo for the listing's user id, not from this result
            ' set.
            strPut = strPut & vbCrLf & "<a href=""search.aspx?keyword=" & Server.UrlEncode(rslist.Fields("C_name").Value & "") & """>查看该会员所有供求信息</a>[共<span class=""ClassTitle14""><font face=""Verdana, Arial, Helvetica, sans-serif"">" & AppFun.CountInfo(rslist.Fields("I_userid").Value, True) & "</font></span>条]</div>"
            strPut = strPut & vbCrLf & "<div style=""float:right;padding-right:10px;padding-top:5px;"">" & GetMemberTypeLogo(rslist.Fields("M_Habitus").Value) & "</div>"
            strPut = strPut & vbCrLf & "</div>"
            strPut = strPut & vbCrLf & "</td>"
            strPut = strPut & vbCrLf & "<td style=""width:21%""><div align=""center"">"
            strPut = strPut & vbCrLf & "" & rslist.Fields("M_Province").Value & "·" & rslist.Fields("M_city").Value & ""
            strPut = strPut & vbCrLf & "</div></td>"
            ' Each row loads a separate script from online.aspx for its member id, so a page of N
            ' rows makes N extra requests.
            strPut = strPut & vbCrLf & "<td style=""width:17%""><script type=""Text/JavaScript"" src=""../Include/online.aspx?Dallerio_userid=" & rslist.Fields("M_userid").Value & """></script></td>"
            strPut = strPut & vbCrLf & "</tr>"
            i = i + 1
            rslist.MoveNext()
        Loop
        strPut = strPut & vbCrLf & "<tr>"
        strPut = strPut & vbCrLf & "<td style=""height:27"" colspan=""5""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
        strPut = strPut & vbCrLf & "<tr>"
        strPut = strPut & vbCrLf & "<td style=""width:7%""><div align=""center"">"
        strPut = strPut & vbCrLf & "<input type=""submit"" name=""Submit"" value=""对比"" onclick=""location.href='than.aspx'"" />"
        strPut = strPut & vbCrLf & "</div></td>"
        strPut = strPut & vbCrLf & "<td style=""width:52%"" class=""Font14b"">请选择要对比的产品</td>"
        strPut = strPut & vbCrLf & "<td style=""width:21%""><div align=""center""></div></td>"
        strPut = strPut & vbCrLf & "<td style=""width:3%"" valign=""top""><img src=""" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/gojump01.gif"" width=""16"" height=""16"" /></td>"
        strPut = strPut & vbCrLf & "<td style=""width:17%""><a href=""index.html"">返回到商业机会首页</a></td>"
        strPut = strPut & vbCrLf & "</tr>"
        strPut = strPut & vbCrLf & "</table></td>"
        strPut = strPut & vbCrLf & "</tr></form>"
        strPut = strPut & vbCrLf & "</table>"
        Return strPut
    End Function

    ''' <summary>
    ''' Gives the row count of the whole filtered query, not of the current page.
    ''' </summary>
    <PageTag("记录总数", Nothing)> Protected ReadOnly Property RecordCount() As Integer
        Get
            Return rslist.RecordCount
        End Get
    End Property

    <PageTag("分页", Nothing)> Protected Function Pagination() As String
        ' The template's numbered placeholders are filled by AppFun.ClientPagination from the page
        ' count, record count, page size and current page of rslist.
        Return AppFun.ClientPagination(rslist.PageCount, rslist.RecordCount, rslist.PageSize, "共{2}条记录，当前为第{1}页，共{0}页，{3}条/页", -1, True)
    End Function

    ''' <summary>
    ''' Overrides the base page's company source. It returns the newest rowcount companies whose
    ''' C_Unit contains 5, whose C_tjunit is 1, and whose name contains Keyword with quotes doubled.
    ''' A missing keyword gives the pattern '%%', which matches any non-null name.
    ''' </summary>
    Protected Overrides Function GetTopCompanyRecordset(ByVal rowcount As Integer) As Object
        Return DBMS.Execute("SELECT TOP " & CStr(rowcount) & " C.C_name,C.C_mb,C.C_userid,C.id,C.C_PurveyProducts,M.M_Habitus from Asean_Company C left join Asean_Member M on (m.M_userid=c.C_userid) where C.C_Unit like '%5%'  and C.C_tjunit=1 and C.C_name like '%" & Replace(Keyword, "'", "''") & "%' order by C.id desc", ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
    End Function


    <PageTag()> Protected ReadOnly Property Keyword() As String
        Get
            Return Request.QueryString("keyword")
        End Get
    End Property

    <PageTag()> Protected ReadOnly Property InfoType() As Integer
        Get
            Return AppFun.IsNull(Request.QueryString("I_type"), 0)
        End Get
    End Property

    ''' <summary>
    ''' Releases rslist and then the shared DBMS connection. RecordList, RecordCount and Pagination
    ''' all read rslist, so this must run only after they have.
    ''' </summary>
    Protected Sub Page_Loaded()
        rslist.Close()
        rslist = Nothing
        DBMS.Close()
    End Sub

End Class
