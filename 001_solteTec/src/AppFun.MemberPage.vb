' Builds a member's static HTML page from a per-member template folder and one database record.
' CreateMemberPage picks the template set from the record, reads the named page and inlines its
' include files. It then hands the text to MakeMemberHtml, which replaces $...$ placeholders with
' record fields, generated fragments and per-user link URLs. The result is written under the
' member's own folder. Both methods use HttpContext.Current, so they work only during a web
' request, and the recordset must be positioned on the member's row.
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class AppFun
#Region "生成会员页"

    ''' <summary>
    ''' rs supplies both the template choice and the placeholder values. pageName is the template
    ''' file to read, and saveFile is the output name in the member folder, so one template can be
    ''' rendered to a different file name.
    ''' </summary>
    Private Shared Sub CreateMemberPage(ByVal rs As ADODB.Recordset, ByVal userid As String, ByVal pageName As String, ByVal saveFile As String)
        ' The C_mb column selects the template subfolder under SiteMB, and an empty column falls
        ' back to the page1 set.
        Dim mb As Object = IsNull(rs("C_mb").Value, "page1")
        ' Output goes to a directory per userid under the member path, resolved to a physical
        ' path.
        Dim saveDir = HttpContext.Current.Server.MapPath("~/" & AppConst.MemberPath & "/" & userid)
        Dim sourceDir = HttpContext.Current.Server.MapPath("~/SiteMB/" & mb & "/")
        Dim sourceHtmlPath = Path.Combine(sourceDir, pageName)
        ' 检查模板文件是否存在
        If Not File.Exists(sourceHtmlPath) Then
            ' A missing template is reported into the current response instead of being thrown.
            ' The method then returns without writing anything, so the caller gets no return value
            ' telling it that no page was produced.
            HttpContext.Current.Response.Write("无法找到 /" & AppConst.MBPath & "/" & mb & "/" & pageName & " 文件！")
            Return
        End If

        ' ==========
        ' 替换模板中的 include 标签为源内容
        ' 处理好模板之后再生成具体网页
        ' ==========

        Dim html As String = File.ReadAllText(sourceHtmlPath, Encoding.Default)
        ' The pattern matches tags such as <!--#include file="head.htm"-->. It captures the file
        ' name lazily, so two tags on one line stay separate, and include paths resolve relative
        ' to the template folder.
        Dim m As Match = Regex.Match(html, "<!--#include file=""(.+?)""-->", RegexOptions.IgnoreCase)
        ' Matches come from the original template text, so tags inside inserted include files are
        ' not expanded; inclusion goes only one level deep.
        While m.Success
            Dim includePath = Path.Combine(sourceDir, m.Groups(1).Value)
            ' An include whose file is missing stays in the page as the literal comment tag.
            If File.Exists(includePath) Then
                Dim text As String = File.ReadAllText(includePath, Encoding.Default)
                ' String.Replace swaps every copy of the same tag at once. A repeated include is
                ' therefore inserted everywhere on its first match, and later identical matches
                ' find nothing left to replace.
                html = html.Replace(m.Value, text)
            End If

            m = m.NextMatch()
        End While
        ' 替换掉所有标签
        html = MakeMemberHtml(rs, html, userid)
        ' 页面 , 目标路径
        WriteTextFile(Path.Combine(saveDir, saveFile), html)
    End Sub

    ''' <summary>
    ''' mb holds the template text, not the template name used in CreateMemberPage. VB Replace
    ''' compares case-sensitively by default, so each placeholder must appear in the template
    ''' spelled exactly as here. Tokens absent from the template are simply skipped.
    ''' </summary>
    Private Shared Function MakeMemberHtml(ByVal rs As ADODB.Recordset, ByVal mb As String, ByVal userid As String) As String
        Dim c_name = rs("c_name").Value
        ' Each optional column is paired with a default text passed to IsNull, which is shown when
        ' the member left the field empty.
        Dim C_PurveyProducts = IsNull(rs("C_PurveyProducts").Value, "暂无")
        Dim C_BuyProducts = IsNull(rs("C_BuyProducts").Value, "暂无")
        Dim C_license = IsNull(rs("C_cy").Value, "暂无")
        Dim C_mode = IsNull(rs("C_mode").Value, "暂无")
        Dim C_CEO = IsNull(rs("C_CEO").Value, "没有填写")
        Dim C_Turnover = IsNull(rs("C_Turnover").Value, "暂无")
        Dim C_PeopleCount, C_CreateTime, C_RegFund As Object
        C_CreateTime = IsNull(rs("C_CreateTime").Value, "待确认")
        C_RegFund = IsNull(rs("C_RegFund").Value, "待确认")
        C_PeopleCount = IsNull(rs("C_PeopleCount").Value, "暂无")
        Dim M_Adder = IsNull(rs("M_Adder").Value, "待确认")
        Dim C_url, M_email, M_Tel, M_Fax As Object
        M_Tel = IsNull(rs("M_Tel").Value, AppConst.SiteTel)
        M_Fax = IsNull(rs("M_Fax").Value, AppConst.SiteFax)
        M_email = IsNull(rs("M_email").Value, "webmaster@site.example")
        C_url = IsNull(rs("C_url").Value, AppConst.SiteUrl)
        Dim C_midi, C_bgcolor As Object
        C_midi = IsNull(rs("smt_midi").Value, "")
        ' The background colour defaults to white, and the midi value defaults to an empty string
        ' so that $C_midi$ vanishes from the page.
        C_bgcolor = IsNull(rs("smt_color").Value, "#ffffff")
        Dim M_name = IsNull(rs("M_name").Value, "示例科技")

        ' 基础信息替换
        mb = Replace(mb, "$C_name$", EncodeMemberText(Trim(rs("C_name").Value)))
        ' The output of detail, language, member_logo, product and OutputHtml goes in without
        ' EncodeMemberText, so those helpers supply ready HTML, while the free-text fields below
        ' are encoded.
        mb = Replace(mb, "$detail$", detail(LCase(rs("M_userid").Value)))
        mb = Replace(mb, "$language$", language(rs("M_Habitus").Value, rs("Cid").Value, LCase(rs("C_userid").Value)))
        mb = Replace(mb, "$id$", rs("cid").Value)
        mb = Replace(mb, "$userid$", LCase(rs("C_userid").Value))
        mb = Replace(mb, "$member_logo$", member_logo(rs("M_Habitus").Value))
        ' CDate converts M_time before YearDiff, and a value that is not a date makes CDate throw.
        mb = Replace(mb, "$Years$", YearDiff(CDate(rs("M_time").Value)))
        mb = Replace(mb, "$product$", product(LCase(rs("C_userid").Value)))
        mb = Replace(mb, "$Profile$", OutputHtml(IsNull(rs("C_info").Value, "")))
        ' 主营
        mb = Replace(mb, "$C_PurveyProducts$", EncodeMemberText(C_PurveyProducts))
        ' 采购
        mb = Replace(mb, "$C_BuyProducts$", EncodeMemberText(C_BuyProducts))
        mb = Replace(mb, "$C_cy$", EncodeMemberText(C_license))
        ' 经营模式
        mb = Replace(mb, "$C_mode$", EncodeMemberText(C_mode))
        ' 法人代表
        mb = Replace(mb, "$C_CEO$", EncodeMemberText(C_CEO))

        ' 年营业额
        mb = Replace(mb, "$C_Turnover$", EncodeMemberText(C_Turnover))

        ' 员工人数
        mb = Replace(mb, "$C_PeopleCount$", EncodeMemberText(C_PeopleCount))
        ' 注册时间
        mb = Replace(mb, "$C_CreateTime$", EncodeMemberText(C_CreateTime))

        ' 注册资金
        mb = Replace(mb, "$C_RegFund$", EncodeMemberText(C_RegFund))

        ' 联系地址
        mb = Replace(mb, "$M_Adder$", EncodeMemberText(M_Adder))

        ' 电话
        mb = Replace(mb, "$M_Tel$", EncodeMemberText(M_Tel))

        ' 传真
        mb = Replace(mb, "$M_Fax$", EncodeMemberText(M_Fax))

        ' email
        mb = Replace(mb, "$M_email$", EncodeMemberText(M_email))

        ' 公司主页
        mb = Replace(mb, "$C_url$", EncodeMemberText(C_url))

        ' 背景音乐
        mb = Replace(mb, "$C_midi$", EncodeMemberText(C_midi))
        ' 背景色
        mb = Replace(mb, "$C_bgcolor$", EncodeMemberText(C_bgcolor))
        ' 认证企业
        mb = Replace(mb, "$M_name$", EncodeMemberText(M_name))

        ' 顶部导航
        mb = Replace(mb, "$channeldh$", channeldh())

        ' MakePageContext runs after the member fields are filled but before the link and menu
        ' placeholders. It therefore sees the inserted member text while tokens such as $newsurl$
        ' are still unreplaced.
        mb = MakePageContext(mb, False)

        ' Links are relative query-string URLs built from the userid parameter. For example,
        ' userid abc gives News.aspx?userid=abc, and the userid is inserted as is.
        Dim newsurlTxt = "News.aspx?userid=" & userid & ""
        Dim buytxt = "Buy.aspx?userid=" & userid & ""
        Dim salesurlTxt = "Sale.aspx?userid=" & userid & ""
        Dim newsproducturlTxt = "New_Products.aspx?userid=" & userid & ""
        Dim productsurlTxt = "Products.aspx?userid=" & userid & ""
        Dim classadurlTxt = "ClassAd.aspx?userid=" & userid & ""
        Dim jobsurlTxt = "Jobs.aspx?userid=" & userid & ""
        Dim honorurlTxt = "Honor.aspx?userid=" & userid & ""
        Dim appraiseurlTxt = "Appraise.aspx?userid=" & userid & ""

        ' 链接地址
        ' 动态
        mb = Replace(mb, "$newsurl$", newsurlTxt)
        ' 商机
        mb = Replace(mb, "$saleurl$", salesurlTxt)
        ' 产品目录
        mb = Replace(mb, "$productsurl$", productsurlTxt)
        ' 图文目录
        mb = Replace(mb, "$newsproducturl$", newsproducturlTxt)
        ' 订单
        mb = Replace(mb, "$buyurl$", buytxt)
        ' 分类
        mb = Replace(mb, "$classadurl$", classadurlTxt)
        ' 招聘
        mb = Replace(mb, "$jobsurl$", jobsurlTxt)
        ' 荣誉
        mb = Replace(mb, "$honorurl$", honorurlTxt)
        ' 留言
        mb = Replace(mb, "$appraiseurl$", appraiseurlTxt)

        ' 名称
        ' 模板的基本菜单
        Dim Iyn_name01 = IsNull(rs("Iyn_name01").Value, "网站首页")
        ' The ten menu labels can be set per member, and each falls back to its own default label.
        Dim Iyn_name02 = IsNull(rs("Iyn_name02").Value, "公司动态")
        Dim Iyn_name03 = IsNull(rs("Iyn_name03").Value, "最新供应")
        Dim Iyn_name04 = IsNull(rs("Iyn_name04").Value, "产品展厅")
        Dim Iyn_name05 = IsNull(rs("Iyn_name05").Value, "加密产品")
        Dim Iyn_name06 = IsNull(rs("Iyn_name06").Value, "采购清单")
        Dim Iyn_name07 = IsNull(rs("Iyn_name07").Value, "分类信息")
        Dim Iyn_name08 = IsNull(rs("Iyn_name08").Value, "公司简介")
        Dim Iyn_name09 = IsNull(rs("Iyn_name09").Value, "招聘信息")
        Dim Iyn_name10 = IsNull(rs("Iyn_name10").Value, "展会信息")
        Dim bbs = IIf(AppConst.JtHtml, "Expo.aspx?userid=" & userid & "", "Expo.aspx?userid=" & userid)
        Dim c2c = IIf(AppConst.JtHtml, "Shopping.aspx?userid=" & userid & "", "Shopping.aspx?userid=" & userid)
        Dim shopname = IsNull(rs("IYN_shopname").Value, "订购中心")
        ' Title, description and keywords each fall back to the company name when empty, so a
        ' member with only C_Name set still gets meta text.
        Dim C_webtitle = IsNull(rs("C_webtitle").Value, rs("C_Name").Value)
        Dim C_webdescription = IsNull(rs("C_webdescription").Value, rs("C_Name").Value)
        Dim C_webkeyword = IsNull(rs("C_webkeyword").Value, rs("C_Name").Value)
        Dim M_Combined = IsNull(rs("M_Combined").Value, "待确认")

        mb = Replace(mb, "$C_webkeyword$", EncodeMemberText(C_webkeyword))
        mb = Replace(mb, "$C_webdescription$", EncodeMemberText(C_webdescription))
        mb = Replace(mb, "$C_webtitle$", EncodeMemberText(C_webtitle))

        mb = Replace(mb, "$name01$", EncodeMemberText(Iyn_name01))
        mb = Replace(mb, "$name02$", EncodeMemberText(Iyn_name02))
        mb = Replace(mb, "$name03$", EncodeMemberText(Iyn_name03))
        mb = Replace(mb, "$name04$", EncodeMemberText(Iyn_name04))
        mb = Replace(mb, "$name05$", EncodeMemberText(Iyn_name05))
        mb = Replace(mb, "$name06$", EncodeMemberText(Iyn_name06))
        mb = Replace(mb, "$name07$", EncodeMemberText(Iyn_name07))
        mb = Replace(mb, "$name08$", EncodeMemberText(Iyn_name08))
        mb = Replace(mb, "$name09$", EncodeMemberText(Iyn_name09))

        mb = Replace(mb, "$name10$", EncodeMemberText(Iyn_name10))
        ' bbs and c2c are inserted unencoded as URLs, unlike the labels around them.
        mb = Replace(mb, "$bbs$", bbs)
        mb = Replace(mb, "$shopname$", EncodeMemberText(shopname))
        mb = Replace(mb, "$c2c$", c2c)
        mb = Replace(mb, "$M_Combined$", EncodeMemberText(M_Combined))
        ' profile_pic and C_logo receive the raw column values, and their output is inserted as
        ' is.
        mb = Replace(mb, "$profile_pic$", profile_pic(rs("c_workshop").Value))
        mb = Replace(mb, "$C_logo$", C_logo(rs("C_logo").Value))
        Return mb
    End Function

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull into an empty string, and HtmlEncode then escapes
    ''' markup characters, so "A&amp;B&lt;i&gt;" becomes "A&amp;amp;B&amp;lt;i&amp;gt;". Numbers and
    ''' dates are turned into text with the current culture.
    ''' </summary>
    Private Shared Function EncodeMemberText(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function


#End Region

End Class
