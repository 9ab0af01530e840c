''' <summary>
''' Writes one HTML fragment per request, chosen by the "type" request value: 1 gives the short
''' detail rows, 2 the contact tab panel and 3 the name card. Each builder parses "id" as a Long,
''' reads that row of SQL_info, and returns a fixed message when no row exists. Otherwise it picks
''' one of three variants with the same test: a login prompt when I_type is 2 and
''' AppConst.CookieUserID is null per AppFun.IsNull, an upgrade notice when I_type is 2 and the
''' member level from AppFun.GetMemberHabitus is below 3, and the real contact data in every other
''' case. Record values go through HtmlText before they enter markup, and the company home page
''' address also goes through HomeUrlAttr. Page_Load writes the fragment as built, or after
''' AppFun.ConvertHtmlToJS, depending on the "p" request value.
''' </summary>
Public Class DetailInfo
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Entry point and dispatcher. The request indexer searches query string, form, cookies and
    ''' server variables in turn, so "type", "id" and "p" may come from any of them; the builders
    ''' read "id" the same way.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strResult
        ' A missing "type" comes back as Nothing, which VB compares as an empty string, so it
        ' matches none of the cases and falls to Case Else.
        Select Case Request("type")
            Case "1"
                strResult = GetDetailInfo()
            Case "2"
                strResult = GetInfoTab()
            Case "3"
                strResult = GetNameCard()
            Case Else
                ' Unknown types still produce a response: an empty string that also passes through
                ' the conversion step below.
                strResult = ""
        End Select
        ' Any value other than "true", including a missing "p", sends the fragment, error message
        ' included, through AppFun.ConvertHtmlToJS; only p=true writes the raw HTML.
        If Request("p") <> "true" Then strResult = AppFun.ConvertHtmlToJS(strResult)
        ' The builders return one string rather than writing as they go, so this single write is
        ' the only output of the page.
        Response.Write(strResult)
    End Sub

    ''' <summary>
    ''' Builds the contact tab panel. The login form, the upgrade notice and the three-tab company
    ''' panel are alternatives, and exactly one is appended to the empty string.
    ''' </summary>
    Protected Function GetInfoTab() As String
        Dim Rs As ADODB.Recordset
        Dim MemberHabitus As Integer
        Dim infoId As Long
        ' TryParse leaves infoId at 0 when "id" is missing or not a number, so "abc" yields
        ' "select * from SQL_info WHERE ID=0". Because the value is a Long, only its digits and
        ' sign reach the SQL text.
        Long.TryParse(Request("id"), infoId)
        ' The cursor and lock arguments ask for a keyset, read-only cursor; the recordset is only
        ' read and closed below.
        Rs = DBMS.Execute("select * from SQL_info WHERE ID=" & infoId, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        ' EOF straight after opening means no row matched. The recordset is closed before the
        ' early return, and the message replaces the panel in the response.
        If Rs.EOF Then
            Rs.Close()
            Return "无效的商机编号！"
        End If

        Dim I_type
        Dim strResult As String
        ' The level is fetched before the branch, although only the second branch compares it with
        ' 3.
        MemberHabitus = AppFun.GetMemberHabitus(Nothing)
        ' The second argument gives a fallback of 0. Only the value 2 leads to the restricted
        ' branches, so every other I_type, the fallback included, shows full contact data.
        I_type = AppFun.IsNull(Rs.Fields("I_type").Value, 0)

        strResult = ""

        ' This test comes before the level test. A visitor without a cookie user id therefore gets
        ' the login form whatever MemberHabitus returns, and the upgrade notice can only appear
        ' once a cookie user id exists.
        If I_type = 2 AndAlso AppFun.IsNull(AppConst.CookieUserID) Then
            strResult += vbCrLf & "<table style=""background-color:#DDDDDD; width:100%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; width:2%"">&nbsp;</td>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF"" colspan=""2""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"" >"
            strResult += vbCrLf & "<tr style=""background-color:#FFFFFF"">"
            strResult += vbCrLf & "<td style=""height:24; width:32%"" class=""cardshowSelected""><div align=""center"">"
            strResult += vbCrLf & "<table style=""width:98%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""width:30""><div align=""center""><img src=""../images/icon_contact.gif"" width=""23"" height=""15"" /></div></td>"
            strResult += vbCrLf & "<td style=""width:59"" class=""Nav_title"">联系信息</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
            strResult += vbCrLf & "</div></td>"
            ' Login and registration links are built relative to the parent folder from
            ' AppConst.UserPath, so they assume this page is served one level below the site root.
            strResult += vbCrLf & "<td style=""width:68%"" class=""00088"">&nbsp;&nbsp;<span class=""style1"">会员请<a href=""../" & AppConst.UserPath & "/login.aspx"">登录</a>后查看...</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
            strResult += vbCrLf & "<table style=""background-color:#CCCCCC; width:100%""  border=""0"" cellpadding=""0"" cellspacing=""1"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#F2f2f2""><table style=""width:99%""  border=""0"" cellpadding=""0"" cellspacing=""0"">"
            ' The form posts straight to the login page. Along with the typed credentials and the
            ' captcha text, the hidden fields send a fixed "login" marker and this record's id.
            strResult += vbCrLf & "<form name=""lform"" method=""post"" action=""../" & AppConst.UserPath & "/login.aspx"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:24%""><div align=""center"">会员名：</div></td>"
            strResult += vbCrLf & "<td colspan=""3""><input name=""UserID"" type=""text"" id=""UserID"" size=""16"" />"
            strResult += vbCrLf & "<input name=""send"" type=""hidden"" value=""login"" />"
            ' The id comes from the recordset, not from the request, so it is the matched row's
            ' key rather than the raw "id" text.
            strResult += vbCrLf & "<input name=""id"" type=""hidden"" value=""" & Rs.Fields("id").Value & """ /></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25""><div align=""center"">密 &nbsp;码：</div></td>"
            strResult += vbCrLf & "<td colspan=""3""><input name=""UserPWD"" type=""password"" id=""UserPWD"" size=""16"" />"
            strResult += vbCrLf & "<a href=""../forgetpwd.aspx"">忘记密码？</a></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td>&nbsp;</td>"
            strResult += vbCrLf & "<td colspan=""2"">照此输入验证码 </td>"
            strResult += vbCrLf & "<td style=""width:40%""><B><img src=""../images/icon_downarrow1.gif"" width=""12"" height=""12"" /></b></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td>&nbsp;</td>"
            ' Clicking the captcha image appends a number from Math.floor(Math.random() * 1000), 0
            ' to 999, for example GetCode.aspx?417. The changed address makes the browser fetch a
            ' new image instead of reusing the cached one.
            strResult += vbCrLf & "<td style=""width:14%""><img src=""../Include/GetCode.aspx"" onclick=""this.src='../Include/GetCode.aspx?'+Math.floor(Math.random() * 1000);"" /></td>"
            strResult += vbCrLf & "<td><div align=""center"">"
            ' The captcha box accepts at most 4 characters; the field name lngsafetynumber is what
            ' the login page receives.
            strResult += vbCrLf & "<input name=""lngsafetynumber"" type=""text"" class=""inptu2"" size=""8"" maxlength=""4"" />"
            strResult += vbCrLf & "</div></td>"
            strResult += vbCrLf & "<td><input name=""Submit"" type=""submit"" class=""no"" value=""登 录"" /></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</form>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; height:8"" colspan=""3""></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; height:21"">&nbsp;</td>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; width:8%""><div align=""center""><img src=""../images/icon_point.gif"" width=""18"" height=""19"" /></div></td>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; width:90%"">如果你还不是会员？<a href=""../" & AppConst.UserPath & "/rega.aspx"">点击马上申请？</a></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; height:21"">&nbsp;</td>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF"">&nbsp;</td>"
            ' The hotline number is inserted from AppConst.SiteTel as it stands, with no encoding.
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF"" class=""red_12""><strong>申请热线：" & AppConst.SiteTel & "</strong></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
        ElseIf I_type = 2 AndAlso MemberHabitus < 3 Then
            strResult += vbCrLf & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"" >"
            strResult += vbCrLf & "<tr style=""background-color:#FFFFFF"">"
            strResult += vbCrLf & "<td style=""height:24; width:32%"" class=""cardshowSelected""><div align=""center"">"
            strResult += vbCrLf & "<table style=""width:98%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""width:30""><div align=""center""><img src=""../images/icon_contact.gif"" width=""23"" height=""15"" /></div></td>"
            strResult += vbCrLf & "<td style=""width:59"" class=""Nav_title"">联系信息</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
            strResult += vbCrLf & "</div></td>"
            strResult += vbCrLf & "<td style=""width:68%"" class=""00088"">&nbsp;</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr style=""background-color:#FFFFFF"" valign=""top"">"
            strResult += vbCrLf & "<td style=""height:84"" colspan=""2""><table style=""background-color:#CCCCCC; width:100%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#F3F3F3; height:110""><table style=""width:95%""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""0"">"
            strResult += vbCrLf & "<tr>"
            ' The notice names the site twice, through AppConst.SiteNameFW and AppConst.SiteName;
            ' neither is encoded.
            strResult += vbCrLf & "<td colspan=""2"" class=""00009"">&nbsp;&nbsp;&nbsp;&nbsp;<font color=""#FF5C00"">对不起,您的会员等级不够,</font>如要查看该信息的内容,请先升级成为" & AppConst.SiteNameFW & "会员,如有任何疑问,请与" & AppConst.SiteName & "客服部联系！</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:49%"" class=""00009""><div align=""right""><img src=""../images/icon_point.gif"" width=""18"" height=""19"" /></div></td>"
            strResult += vbCrLf & "<td style=""width:51%"" class=""00009""><div align=""center"" class=""red_12"">客服热线：" & AppConst.SiteTel & "</div></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
        Else
            ' Full panel, reached when I_type is not 2, or when a cookie user id exists and
            ' MemberHabitus is 3 or more.
            strResult += vbCrLf & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"" >"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""width:3%"">&nbsp;</td>"
            strResult += vbCrLf & "<td style=""width:97%""><a name=""lianxi""></a>"
            ' The script tag sits inside the fragment, before the tab cells whose onclick handlers
            ' call seccardshow and secBoard, so it has to stay in this output for those clicks to
            ' work.
            strResult += vbCrLf & "<script type=""Text/JavaScript"" src=""/Include/DetailInfo.js""></script>"
            strResult += vbCrLf & "<table style=""width:100%"" class=""cardshowFont"" id=""secTable"" cellspacing=""0"" cellpadding=""0"" border=""0"">"
            strResult += vbCrLf & "<tbody>"
            strResult += vbCrLf & "<tr align=""center"">"
            ' The three header cells pass 1, 2 and 3 to seccardshow and 0, 1 and 2 to secBoard.
            ' The zero-based number matches the position of the three tbody blocks in mainTable,
            ' so reordering tabs or panels means changing both together.
            strResult += vbCrLf & "<td style=""height:27; width:125""  class=""cardshowNormal"" onclick=""seccardshow(1);secBoard(0);"">公司信息</td>"
            strResult += vbCrLf & "<td style=""width:6"" class=""cardshowSpace"">&nbsp;</td>"
            strResult += vbCrLf & "<td style=""height:27; width:110"" class=""cardshowNormal"" onclick=""seccardshow(2);secBoard(1);"">认证信息</td>"
            strResult += vbCrLf & "<td style=""width:6"" class=""cardshowSpace"">&nbsp;</td>"
            ' Only the contact tab starts with the cardshowSelected class, matching the only tbody
            ' below that is not hidden.
            strResult += vbCrLf & "<td style=""height:27; width:90"" class=""cardshowSelected"" onclick=""seccardshow(3);secBoard(2);"" noWrap=""noWrap""><img height=""15"" hspace=""3"" src=""../images/icon_contact.gif"" width=""23"" align=""absMiddle"" border=""0"" />联系信息</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</tbody>"
            strResult += vbCrLf & "</table>"
            ' mainTable holds three tbody panels in tab order: company facts, certification and
            ' contact. The first two start with DISPLAY: none, so contact details show first.
            strResult += vbCrLf & "<table style=""width:100%; height:38"" class=""boardMain"" id=""mainTable"" cellspacing=""0"" cellpadding=""0""  border=""0"">"
            strResult += vbCrLf & "<tbody  style=""DISPLAY: none"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td colspan=""2"" align=""center""><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""1"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""width:30%""><div align=""center""><strong>企业类型：</strong></div></td>"
            ' Each record field goes through HtmlText, so a null field renders as an empty cell
            ' instead of raising an error.
            strResult += vbCrLf & "<td style=""width:70%"">" & HtmlText(Rs.Fields("C_cy").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td><div align=""center""><strong>经营模式：</strong></div></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("C_mode").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td><div align=""center""><strong>员工人数：</strong></div></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("C_peoplecount").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td><div align=""center""><strong>注册资金：</strong></div></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("C_RegFund").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td>&nbsp;</td>"
            strResult += vbCrLf & "<td><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""width:37%""><div align=""right""><img src=""../images/icon_point.gif"" width=""18"" height=""19"" /></div></td>"
            ' The company link uses GetCompanyUrl with the company id, the user id and True.
            ' GetNameCard calls it with member level, company id and user id, so any change to
            ' that function must be checked against both forms.
            strResult += vbCrLf & "<td style=""width:63%""><div align=""center""><a href=""" & AppFun.GetCompanyUrl(Rs.Fields("c_id").Value, Rs.Fields("I_userid").Value, True) & """ target=""_blank"">查看该公司详细资料</a></div></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</tbody>"
            strResult += vbCrLf & "<tbody style=""DISPLAY: none"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td align=""center"" class=""S lh15""><table style=""width:98%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""width:35%"" rowspan=""4"">&nbsp;</td>"
            strResult += vbCrLf & "<td style=""height:24"" colspan=""2""><strong>工商注册信息</strong>：</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            ' The member type name comes from M_Habitus and the membership year from
            ' AppFun.YearDiff over M_time; both are inserted without HtmlText.
            strResult += vbCrLf & "<td style=""height:24"" colspan=""2""><strong>" & AppFun.GetMemberTypeName(Rs.Fields("M_Habitus").Value) & "：</strong>第" & AppFun.YearDiff(Rs.Fields("M_time").Value) & "年</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:24"" colspan=""2""><strong>证书及荣誉：</strong></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:24; width:65%"" colspan=""2""><strong>会员评价总数：</strong></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</tbody>"
            strResult += vbCrLf & "<tbody>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td align=""middle"" class=""S  lh13""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            ' The manager row is emitted only when C_Ceo is not null per AppFun.IsNull; the other
            ' contact rows are always present, even when their fields are empty.
            If Not AppFun.IsNull(Rs.Fields("C_Ceo").Value) Then
                strResult += vbCrLf & "<tr>"
                strResult += vbCrLf & "<td style=""height:22; padding-left:15px "" colspan=""2""><b>" & HtmlText(Rs.Fields("C_Ceo").Value) & "</b>(总经理)</td>"
                strResult += vbCrLf & "</tr>"
            End If

            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:20; width:30%""><div align=""center""><strong>电　　话：</strong></div></td>"
            strResult += vbCrLf & "<td style=""width:70%"">" & HtmlText(Rs.Fields("M_tel").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:20""><div align=""center""><strong>移动电话：</strong></div></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("M_Combined").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:20""><div align=""center""><strong>传　　真：</strong></div></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("M_Fax").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:20""><div align=""center""><strong>地　　址：</strong></div></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("M_Adder").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:20""><div align=""center""><strong>邮　　编：</strong></div></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("M_Zipcode").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:20"" align=""center""><strong>联 系 人：</strong></td>"
            strResult += vbCrLf & "<td>" & HtmlText(Rs.Fields("M_name").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:20""><div align=""center""><B>公司主页：</b></div></td>"
            ' The href and the visible text are encoded separately. "javascript:x" gives an empty
            ' href from HomeUrlAttr, but its encoded text still shows as the link label.
            strResult += vbCrLf & "<td><a href=""" & HomeUrlAttr(Rs.Fields("C_url").Value) & """ target=""_blank"">" & HtmlText(Rs.Fields("C_url").Value) & "</a></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</tbody>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
        End If

        ' Reached from all three branches, so the recordset is closed on every path except when an
        ' exception is thrown while building.
        Rs.Close()
        Return strResult
    End Function

    ''' <summary>
    ''' Builds a 480-pixel name card. All three variants share the header with company name and
    ''' manager line and the logo cell; they differ only in the seven contact cells and in whether
    ''' links are added.
    ''' </summary>
    Protected Function GetNameCard() As String
        Dim Rs As ADODB.Recordset
        Dim infoId As Long
        ' Same id parsing and zero fallback as GetInfoTab, so the three builders always look up
        ' the same row for one request.
        Long.TryParse(Request("id"), infoId)
        Rs = DBMS.Execute("select * from SQL_info WHERE ID=" & infoId, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If Rs.EOF Then
            Rs.Close()
            Return "无效的商机编号！"
        End If

        ' Declared without a type, these hold Object values, so the comparisons with 2 and 3 below
        ' are resolved at run time.
        Dim I_type, MemberHabitus
        Dim strResult As String
        I_type = AppFun.IsNull(Rs.Fields("I_type").Value, 0)
        MemberHabitus = AppFun.GetMemberHabitus(Nothing)

        strResult = ""

        ' Same first test as in GetInfoTab. Here the company name, manager and logo stay visible,
        ' and only the contact cells are replaced by a login notice.
        If I_type = 2 AndAlso AppFun.IsNull(AppConst.CookieUserID) Then
            ' The outer table's background is the skin color from AppConst.SkinColor. With
            ' cellspacing 1 around a white cell, that color shows as a one-pixel border.
            strResult += vbCrLf & "<table style=""background-color:" & AppConst.SkinColor & "; width:480""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; height:250"" valign=""top""><table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:34; padding-left:10px;font-size:16px"" >" & HtmlText(Rs.Fields("C_name").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            ' Unlike GetInfoTab, the manager line has no null check. A null C_CEO becomes an empty
            ' string in HtmlText, so the cell shows only the "(总经理)" suffix.
            strResult += vbCrLf & "<td style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/namecard_2.gif); height:27; padding-left:20px;font-size:16px;color:#FFFFFF"" >" & HtmlText(Rs.Fields("C_CEO").Value) & "(总经理)</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:18""></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
            strResult += vbCrLf & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:81; width:5""><div align=""center""></div></td>"
            strResult += vbCrLf & "<td valign=""top""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">电　　话：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">该信息的内容登录后才能查看</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">移动电话：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">该信息的内容登录后才能查看</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">传　　真：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">该信息的内容登录后才能查看</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">地　　址：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">该信息的内容登录后才能查看</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">邮　　编：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">该信息的内容登录后才能查看</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80"" align=""center"">联 系 人：</td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">该信息的内容登录后才能查看</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">公司主页：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">该信息的内容登录后才能查看</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "<td style=""width:180"">"
            ' A null C_logo falls back to "NoLogo.gif" through AppFun.IsNull. The file name is
            ' encoded and placed under SiteUrl/company/Logo/; in the restricted variants the logo
            ' is not a link.
            strResult += vbCrLf & "<img src=""" & AppConst.SiteUrl & "/company/Logo/" & HtmlText(AppFun.IsNull(Rs.Fields("C_logo").Value, "NoLogo.gif")) & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 "" /></td>"
            strResult += vbCrLf & "<td style=""height:81; width:5""><div align=""center""></div></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
        ElseIf MemberHabitus < 3 AndAlso I_type = 2 Then
            strResult += vbCrLf & "<table style=""background-color:" & AppConst.SkinColor & "; width:480""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; height:250"" valign=""top""><table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:34; padding-left:10px;font-size:16px"" >" & HtmlText(Rs.Fields("C_name").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/namecard_2.gif); height:27; padding-left:20px;font-size:16px;color:#FFFFFF"" >" & HtmlText(Rs.Fields("C_CEO").Value) & "(总经理)</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:18""></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
            strResult += vbCrLf & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:81; width:5""><div align=""center""></div></td>"
            strResult += vbCrLf & "<td valign=""top""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">电　　话：</div></td>"
            ' Each of the seven cells repeats the same upgrade message with AppConst.SiteNameFW,
            ' so changing the wording means editing all seven.
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">移动电话：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">传　　真：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">地　　址：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">邮　　编：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80"" align=""center"">联 系 人：</td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">公司主页：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210""><span class=""bottomline"">您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!</span></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "<td style=""width:180"">"
            strResult += vbCrLf & "<img src=""" & AppConst.SiteUrl & "/company/Logo/" & HtmlText(AppFun.IsNull(Rs.Fields("C_logo").Value, "NoLogo.gif")) & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 "" /></td>"
            strResult += vbCrLf & "<td style=""height:81; width:5""><div align=""center""></div></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
        Else
            ' Full card, under the same conditions as the full panel in GetInfoTab.
            strResult += vbCrLf & "<table style=""background-color:" & AppConst.SkinColor & "; width:480""  border=""0"" align=""center"" cellpadding=""0"" cellspacing=""1"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-color:#FFFFFF; height:250"" valign=""top""><table style=""width:100%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:34; padding-left:10px;font-size:16px"" >" & HtmlText(Rs.Fields("C_name").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""background-image:url(" & AppConst.SiteUrl & "/" & AppConst.SkinPath & "/namecard_2.gif); height:27; padding-left:20px;font-size:16px;color:#FFFFFF"" >" & HtmlText(Rs.Fields("C_CEO").Value) & "(总经理)</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:18""></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
            strResult += vbCrLf & "<table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:81; width:5""><div align=""center""></div></td>"
            strResult += vbCrLf & "<td valign=""top""><table style=""width:100%""  border=""0"" cellspacing=""0"" cellpadding=""0"">"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">电　　话：</div></td>"
            ' Phone, mobile, fax, address, postcode and contact come from the same fields that
            ' GetInfoTab shows, each encoded by HtmlText.
            strResult += vbCrLf & "<td style=""height:25; width:210"">" & HtmlText(Rs.Fields("M_tel").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">移动电话：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210"">" & HtmlText(Rs.Fields("M_Combined").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">传　　真：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210"">" & HtmlText(Rs.Fields("M_Fax").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">地　　址：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210"">" & HtmlText(Rs.Fields("M_Adder").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">邮　　编：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210"">" & HtmlText(Rs.Fields("M_Zipcode").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80"" align=""center"">联 系 人：</td>"
            strResult += vbCrLf & "<td style=""height:25; width:210"">" & HtmlText(Rs.Fields("M_name").Value) & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "<tr>"
            strResult += vbCrLf & "<td style=""height:25; width:80""><div align=""center"">公司主页：</div></td>"
            strResult += vbCrLf & "<td style=""height:25; width:210"">"
            ' The home page cell does not use C_url. It shows a fixed image button linking to
            ' GetCompanyUrl with member level, company id and user id, the same address used by
            ' the logo link below.
            strResult += vbCrLf & "<a href=""" & AppFun.GetCompanyUrl(Rs.Fields("M_Habitus").Value, Rs.Fields("c_id").Value, Rs.Fields("I_userid").Value) & """ target=""_blank""><img src=""../images/namecard_3.gif"" width=""126"" height=""23"" border=""0"" /></a>"
            strResult += vbCrLf & "</td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "<td style=""width:180"">"
            ' Only this variant wraps the logo in a link; the two restricted variants show the
            ' same image without one.
            strResult += vbCrLf & "<a href=""" & AppFun.GetCompanyUrl(Rs.Fields("M_Habitus").Value, Rs.Fields("c_id").Value, Rs.Fields("I_userid").Value) & """ target=""_blank""><img src=""" & AppConst.SiteUrl & "/company/Logo/" & HtmlText(AppFun.IsNull(Rs.Fields("C_logo").Value, "NoLogo.gif")) & """ alt="""" width=""180"" height=""60"" border=""1"" style=""border-color:#999999 "" /></a>"
            strResult += vbCrLf & "</td>"
            strResult += vbCrLf & "<td style=""height:81; width:5""><div align=""center""></div></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table></td>"
            strResult += vbCrLf & "</tr>"
            strResult += vbCrLf & "</table>"
        End If

        ' Closed after the branch, so every variant that gets here releases the recordset.
        Rs.Close()
        Return strResult
    End Function

    ''' <summary>
    ''' Builds four short rows: publish date, expiry date, company and contact. The two date rows
    ''' appear for every visitor; only the company and contact rows depend on the access test.
    ''' </summary>
    Protected Function GetDetailInfo() As String
        Dim Rs As ADODB.Recordset
        Dim infoId As Long
        Long.TryParse(Request("id"), infoId)
        ' Same lookup as the other builders, with the same zero fallback and early message when no
        ' row matches.
        Rs = DBMS.Execute("select * from SQL_info WHERE ID=" & infoId, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
        If Rs.EOF Then
            Rs.Close()
            Return "无效的商机编号！"
        End If

        Dim I_type, MemberHabitus
        Dim strResult As String
        I_type = AppFun.IsNull(Rs.Fields("I_type").Value, 0)
        MemberHabitus = AppFun.GetMemberHabitus(Nothing)

        strResult = ""
        strResult += vbCrLf & "<table style=""width:98%"" border=""0"" cellspacing=""0"" cellpadding=""0"">"
        strResult += vbCrLf & "<tr>"
        ' FormatDateTime with LongDate renders in the long date pattern of the current culture, so
        ' the output text changes with the server or thread culture.
        strResult += vbCrLf & "<td style=""height:25"" class=""bottomline"">发布日期：" & FormatDateTime(Rs.Fields("I_FbTime").Value, DateFormat.LongDate) & "</td>"
        strResult += vbCrLf & "</tr>"
        strResult += vbCrLf & "<tr>"
        strResult += vbCrLf & "<td style=""height:25"" class=""bottomline"">有 效 期：" & FormatDateTime(Rs.Fields("I_JzTime").Value, DateFormat.LongDate) & "</td>"
        strResult += vbCrLf & "</tr>"
        strResult += vbCrLf & "<tr>"
        strResult += vbCrLf & "<td style=""height:25"" class=""bottomline"">公&nbsp;&nbsp;&nbsp;&nbsp;司："
        ' The three-way test is written out again for each gated row. Both copies use identical
        ' conditions, so the company and contact rows always show the same variant.
        If I_type = 2 AndAlso AppFun.IsNull(AppConst.CookieUserID) Then
            strResult += vbCrLf & "该信息的内容登录后才能查看"
        ElseIf MemberHabitus < 3 AndAlso I_type = 2 Then
            strResult += vbCrLf & "您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!"
        Else
            strResult += vbCrLf & "" & HtmlText(Rs.Fields("C_name").Value)
        End If
        strResult += vbCrLf & "</td>"
        strResult += vbCrLf & "</tr>"
        strResult += vbCrLf & "<tr>"
        strResult += vbCrLf & "<td style=""height:25"" class=""bottomline"">联 系 人："
        If I_type = 2 AndAlso AppFun.IsNull(AppConst.CookieUserID) Then
            strResult += vbCrLf & "该信息的内容登录后才能查看"
        ElseIf MemberHabitus < 3 AndAlso I_type = 2 Then
            strResult += vbCrLf & "您的会员等级不够,只有成为" & AppConst.SiteNameFW & "会员才能查看!"
        Else
            ' The partner link nests one query string inside another. For I_userid 57 it becomes
            ' User_system_index.aspx?jumpurl=user_Friend_add.aspx?F_Userid=57, with the id
            ' HTML-encoded for the attribute.
            strResult += vbCrLf & "" & HtmlText(Rs.Fields("M_name").Value) & "&nbsp;&nbsp;<img src=""../images/icon_tianjiasy.gif"" width=""13"" height=""12"" />&nbsp;<a href=""../" & AppConst.UserPath & "/User_system_index.aspx?jumpurl=user_Friend_add.aspx?F_Userid=" & HtmlText(Rs.Fields("I_userid").Value) & """ class=""my""><font color=""#FF6633"">添加为商业伙伴</font></a>"
        End If
        strResult += vbCrLf & "</td>"
        strResult += vbCrLf & "</tr>"
        strResult += vbCrLf & "</table>"

        ' Closed on the success path; the no-row path closed the recordset before its early
        ' return.
        Rs.Close()
        Return strResult
    End Function

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into an empty string before encoding, so null
    ''' fields print as nothing. Numbers and dates are converted using the current culture's
    ''' formatting.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Produces an href value for a company home page. A value whose scheme is neither http nor
    ''' https is replaced by an empty string, and the result is HTML-encoded for use inside a quoted
    ''' attribute.
    ''' </summary>
    Private Shared Function HomeUrlAttr(ByVal value As Object) As String
        ' Trimming first means leading spaces cannot push the scheme check past the real first
        ' character, so " https:x" is judged as "https:x".
        Dim url As String = Convert.ToString(value).Trim()
        ' A value with no colon has no scheme at all, so it skips the check and is only encoded;
        ' "site/page" stays as it is.
        Dim colon As Integer = url.IndexOf(":"c)
        If colon >= 0 Then
            ' The first "/", "?" or "#" marks where a path, query or fragment begins; IndexOfAny
            ' returns -1 when none of them occurs.
            Dim pathStart As Integer = url.IndexOfAny(New Char() {"/"c, "?"c, "#"c})
            If (pathStart < 0 OrElse colon < pathStart) AndAlso Not (url.StartsWith("http:", StringComparison.OrdinalIgnoreCase) OrElse url.StartsWith("https:", StringComparison.OrdinalIgnoreCase)) Then
                url = ""
            End If
        End If
        ' Encoding happens after the scheme check, so the check sees the raw text and the caller
        ' receives attribute-ready output.
        Return System.Web.HttpUtility.HtmlEncode(url)
    End Function

End Class
