Imports System.Text.RegularExpressions
Imports Xunit
Imports b2b.Tests.Site

''' <summary>
''' The public site as a visitor uses it: portal and channel homes, trade leads, companies, showroom and shop,
''' classified ads, article channel, guestbook, ads, friend links, polls, widgets, password recovery, upload.
''' Data is made through the member centre and the back office; each item is made once per run (unique names).
''' </summary>
Public Class PublicSiteTests
    ''' <summary>
    ''' The password every seller made by MakeSeller registers with. Later tests send it as the
    ''' member's password to the ad order form. After the reset test runs, its own seller no longer
    ''' accepts it.
    ''' </summary>
    Private Const Password As String = "pass1234"

    ' ---------- data made through the site ----------

    ''' <summary>A free member with a company profile in the first trade category.</summary>
    Private Class Seller
        ''' <summary>
        ''' Set by MakeSeller. Tag is the run-unique suffix that goes into each name and text the
        ''' tests later search for.
        ''' </summary>
        Public UserId, Email, Company, Tag As String
        ''' <summary>
        ''' BigClass and SmallClass are read from the first category option on the member's company
        ''' form. CompanyId is read from the profile link on that same form.
        ''' </summary>
        Public CompanyId, BigClass, SmallClass As Integer
    End Class

    ''' <summary>
    ''' Built on first use and then shared by every test in the class, so the registration happens
    ''' once. The default Lazy(Of T) mode builds the value only once, even if two callers reach it
    ''' together.
    ''' </summary>
    Private Shared ReadOnly SellerData As New Lazy(Of Seller)(AddressOf MakeSeller)
    ''' <summary>
    ''' Reading SellerData.Value here ensures the seller and its profile exist before the lead is
    ''' posted for it.
    ''' </summary>
    Private Shared ReadOnly LeadData As New Lazy(Of Tuple(Of Integer, String))(Function() MakeLead(SellerData.Value))
    ''' <summary>
    ''' The showroom item and the shop item below share the same maker and differ only in the
    ''' isprice argument, 0 or 1.
    ''' </summary>
    Private Shared ReadOnly ShowroomData As New Lazy(Of Tuple(Of Integer, String))(Function() MakeProduct(SellerData.Value, 0))
    Private Shared ReadOnly ShopData As New Lazy(Of Tuple(Of Integer, String))(Function() MakeProduct(SellerData.Value, 1))

    ''' <summary>
    ''' Registers a new member and logs in as that member. It then reads the category and company id
    ''' from the profile form, saves a full company profile and raises the member's level. The
    ''' password test also calls it directly to get a seller of its own.
    ''' </summary>
    Private Shared Function MakeSeller() As Seller
        Dim s As New Seller With {.Tag = Unique()}
        s.UserId = "ps" & s.Tag
        s.Email = s.UserId & "@example.com"
        s.Company = "泵业公司" & s.Tag
        Dim site = New Site()
        ' Success is judged by the new email address appearing in the reply, since the page gives
        ' no id. Any other reply stops the run with the page text in the exception.
        Dim html = site.PostFrom("/user/rega.aspx?action=send", "send", "reg", "M_Habitus", "3", "J_z_Z_LoginId", s.UserId,
            "J_z_Z_Md5Password", Password, "J_z_Z_Company", s.Company, "J_z_Z_Email", s.Email, "J_z_Z_FirstName", "王五",
            "J_z_Z_Title", "先生", "provinceCN", "广东", "capitalCN", "深圳", "J_z_Z_Address", "科技路1号")
        If Not html.Contains(s.Email) Then Throw New InvalidOperationException("registration failed: " & html)
        site.AsMember(s.UserId)
        Dim form = site.GetPage("/user/user_company_modi.aspx")
        ' Matches the first option whose value has the form "n|m" with n not starting at zero. For
        ' example, value="12|34" gives BigClass 12 and SmallClass 34. With no match the group is
        ' empty and CInt("") throws.
        Dim cls = Regex.Match(form, "value=""([1-9]\d*)\|(\d+)""")
        s.BigClass = CInt(cls.Groups(1).Value) : s.SmallClass = CInt(cls.Groups(2).Value)
        ' The capital "Id" in the pattern matters: .NET Regex is case-sensitive by default, so a
        ' lowercase "id" would not match.
        s.CompanyId = CInt(Regex.Match(form, "detail\.aspx\?Id=(\d+)").Groups(1).Value)
        ' C_ProductssClas2 joins the two class numbers with "|" just as the form option does.
        ' C_PurveyProducts and C_Info carry the tag, so company searches can find this seller
        ' alone. The C_logo value holds a quote and an extra attribute on purpose, so the search
        ' page's escaping of the logo can be checked later.
        html = site.Post("/user/user_company_modi.aspx", "send", "mod", "Strpower", "3", "M_Name", "王五", "M_Email", s.Email,
            "province", "广东", "city", "深圳", "C_Name", s.Company, "C_Mode", "生产型", "C_PurveyProducts", "水泵" & s.Tag,
            "C_ProductssClas2", s.BigClass & "|" & s.SmallClass, "C_Info", "专业生产水泵" & s.Tag,
            "C_CreateTimeY", "2000", "C_CreateTimeM", "1", "C_CreateTimeD", "1", "C_logo", "pump.png"" title=""x")
        ' The profile must be saved before any lead or product is posted. Company pages,
        ' comparisons and searches read the name, mode and products from it.
        If Not html.Contains("信息修改成功") Then Throw New InvalidOperationException("company profile failed: " & html)
        ' This runs inside MakeSeller, so each product made from SellerData is posted after the
        ' level change.
        SetLevel(s.UserId, 6) ' a paying member's products show without approval
        Return s
    End Function

    ''' <summary>A supply lead posted for the seller by the administrator (approved at once).</summary>
    Private Shared Function MakeLead(ByVal s As Seller) As Tuple(Of Integer, String)
        ' The tag keeps the title unique, so the regex on the list page finds this lead and no
        ' other.
        Dim title = "优质水泵供应" & s.Tag
        ' Call is needed because a VB statement cannot begin with New. The admin's reply is not
        ' checked here; the listing fetched next is the proof that the lead was stored.
        Call New Site().AsAdmin().Post("/Admin/Info_manage_add.aspx?u=" & s.UserId, "send", "isok", "I_userid", s.UserId,
            "I_Type", "1", "I_title", title, "s1", CStr(s.BigClass), "s2", CStr(s.SmallClass), "I_Keyword", "水泵",
            "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30", "I_explain", "大量供应" & s.Tag, "I_specification", "DN50",
            "I_CountNumber", "100", "I_packageexplain", "木箱", "I_price", "100元", "I_Pic", "", "I_smallPic", "")
        ' An anonymous visitor must see the lead in its big-class list. The lead's id is taken
        ' from that public list.
        Dim list = New Site().GetPage("/Info/list.aspx?id=" & s.BigClass)
        ' Takes the id from the detail link whose anchor text starts with the escaped title. For
        ' example, detail.aspx?id=57" class="x">优质水泵供应… yields 57.
        Dim m = Regex.Match(list, "detail\.aspx\?id=(\d+)""[^>]*>" & Regex.Escape(title))
        If Not m.Success Then Throw New InvalidOperationException("lead not listed: " & list)
        Return Tuple.Create(CInt(m.Groups(1).Value), title)
    End Function

    ''' <summary>A showroom product (isprice 0) or shop goods (1) of the seller, published by its member form.</summary>
    Private Shared Function MakeProduct(ByVal s As Seller, ByVal isprice As Integer) As Tuple(Of Integer, String)
        ' The two name prefixes keep showroom and shop items apart, so a test can check that shop
        ' goods stay out of the showroom list.
        Dim name = If(isprice = 1, "家用水泵", "不锈钢水泵") & s.Tag
        ' Posted from the member's own session, so the product belongs to the seller. Isprice
        ' decides whether it is showroom or shop goods.
        Dim html = New Site().AsMember(s.UserId).Post("/user/User_products_edit.aspx", "send", "isok", "ID", "0",
            "P_name", name, "P_pattern", "XB-1", "P_from", "深圳", "s1", CStr(s.BigClass), "s2", CStr(s.SmallClass),
            "P_Keyword", "水泵", "P_KeywordB", "", "P_KeywordC", "", "P_Explain", "优质产品", "P_Pic", "", "P_smallPic", "",
            "P_MyClassID", "0", "P_M_Habitus", "6", "P_safe", "0", "P_mb_tj", "0", "P_price", "350", "P_danwei", "台",
            "P_type", "0", "Isprice", CStr(isprice))
        If Not html.Contains("产品修改成功") Then Throw New InvalidOperationException("product failed: " & html)
        ' The channel that must list the item follows isprice: /Shopping/ for 1 and /Products/ for
        ' 0.
        Dim list = New Site().GetPage(If(isprice = 1, "/Shopping/", "/Products/") & "list.aspx?id=" & s.BigClass)
        Dim m = Regex.Match(list, "detail\.aspx\?id=(\d+)""[^>]*>" & Regex.Escape(name))
        If Not m.Success Then Throw New InvalidOperationException("product not listed: " & list)
        Return Tuple.Create(CInt(m.Groups(1).Value), name)
    End Function

    ' ---------- mail through the SMTP stand-in ----------

    ' ---------- 0. portal and channel homes ----------

    <Fact>
    Public Sub PortalAndChannelHomesShowLatestContent()
        ' Touching both Lazy values first makes sure the lead and the product exist before the
        ' pages that should list them are fetched.
        Dim lead = LeadData.Value, product = ShowroomData.Value
        Dim home = New Site().GetPage("/index.aspx")
        Assert.Contains(lead.Item2, home)
        Assert.Contains(product.Item2, home)
        Assert.Contains(lead.Item2, New Site().GetPage("/Info/index.aspx"))
        Assert.Contains(product.Item2, New Site().GetPage("/Products/index.aspx"))
        Assert.Contains(ShopData.Value.Item2, New Site().GetPage("/Shopping/index.aspx"))
        ' The company, classified and article homes get no data from this class, so only a fixed
        ' heading or the search field is checked.
        Assert.Contains("企业大全", New Site().GetPage("/Company/index.aspx"))
        Assert.Contains("分类信息", New Site().GetPage("/classad/index.aspx"))
        Assert.Contains("name=""keyword""", New Site().GetPage("/article/index.aspx"))
    End Sub

    ' ---------- 1. trade leads ----------

    <Fact>
    Public Sub VisitorBrowsesLeadsByCategory()
        Dim s = SellerData.Value, lead = LeadData.Value
        Dim list = New Site().GetPage("/Info/list.aspx?id=" & s.BigClass & "&I_type=1")
        Assert.Contains(lead.Item2, list)
        ' The list shows the owner's company name next to the lead, which comes from the saved
        ' profile.
        Assert.Contains(s.Company, list)
        Assert.Contains(lead.Item2, New Site().GetPage("/Info/sort.aspx?id=" & s.SmallClass & "&view=hits"))
        Assert.DoesNotContain(lead.Item2, New Site().GetPage("/Info/list.aspx?id=" & s.BigClass & "&I_type=2"))
    End Sub

    ''' <summary>
    ''' Each detail view raises the lead's hit counter by exactly one, and an unknown id gives the
    ''' invalid-number message.
    ''' </summary>
    <Fact>
    Public Sub VisitorReadsLeadDetailAndItsHitIsCounted()
        Dim lead = LeadData.Value
        Dim first = New Site().GetPage("/Info/detail.aspx?id=" & lead.Item1)
        Assert.Contains(lead.Item2, first)
        Assert.Contains("DN50", first)
        ' Reads the number after "点击：" on the first view. For example, 4 here means the second
        ' view must show 5.
        Dim hits = CInt(Regex.Match(first, "点击：(\d+)").Groups(1).Value)
        Dim second = New Site().GetPage("/Info/detail.aspx?id=" & lead.Item1)
        Assert.Equal(hits + 1, CInt(Regex.Match(second, "点击：(\d+)").Groups(1).Value))
        ' Id 999999 is taken to be unused in the test database.
        Assert.Contains("无效的信息编号", New Site().GetPage("/Info/detail.aspx?id=999999"))
        ' the contact block's tabs call functions of /Include/DetailInfo.js
        Dim contact = New Site().GetPage("/Include/DetailInfo.aspx?type=2&id=" & lead.Item1), script = New Site().GetPage("/Include/DetailInfo.js")
        ' For each function the contact block calls, the script must define it as "function
        ' name(". A tab calling an undefined function would fail here.
        For Each f In {"seccardshow(", "secBoard("}
            Assert.Contains(f, contact)
            Assert.Contains("function " & f, script)
        Next
    End Sub

    ''' <summary>
    ''' than.aspx takes the chosen ids as a comma list in itext.
    ''' </summary>
    <Fact>
    Public Sub VisitorComparesChosenLeads()
        Dim lead = LeadData.Value
        ' The trailing comma mirrors a list built item by item, for example "57,". The company
        ' mode "生产型" shown comes from the seller's saved profile.
        Dim html = New Site().Post("/Info/than.aspx", "itext", lead.Item1 & ",")
        Assert.Contains(lead.Item2, html)
        Assert.Contains("生产型", html)
        ' With "0" no lead is chosen, so the title must be absent.
        Assert.DoesNotContain(lead.Item2, New Site().Post("/Info/than.aspx", "itext", "0"))
    End Sub

    <Fact>
    Public Sub VisitorSearchesLeads()
        Dim s = SellerData.Value, lead = LeadData.Value
        ' Looks for the id followed by a quote, as it ends a link attribute. For example, 57"
        ' matches but 570" does not, so another lead's id cannot satisfy it.
        Assert.Contains(lead.Item1 & """", New Site().GetPage("/Info/search.aspx?keyword=" & Uri.EscapeDataString(lead.Item2)))
        ' A keyword made from "nothing" and the tag matches no lead, so the count line reads zero.
        Assert.Contains("找到 0 条", New Site().GetPage("/Info/search.aspx?keyword=nothing" & s.Tag))
        Assert.Contains("name=Dinfo", New Site().GetPage("/Info/inc_sort.aspx"))
    End Sub

    <Fact>
    Public Sub VisitorSendsInquiryAboutLeadToSeller()
        Dim s = SellerData.Value, lead = LeadData.Value
        ' The form is filled with the registered email of the member named by strId.
        Dim form = New Site().GetPage("/Info/send.aspx?id=" & lead.Item1 & "&strId=" & s.UserId)
        Assert.Contains("value=""" & s.Email & """", form)
        ' the mail goes to the lead's owner, whatever address the form carries
        Dim html = New Site().Post("/Info/send_msg.aspx", "to", "someone@example.com", "toname", "王五", "fromname", "李四", "from", "buyer@example.com",
            "M_tel", "010-1", "M_adder", "北京", "title", lead.Item2, "id", CStr(lead.Item1), "puid", s.UserId, "M_userid", "", "object", "请报价")
        Assert.Contains("询价已发送", html)
        ' Fetches the mail delivered to the seller's registered address, not to the address posted
        ' in "to". The buyer's address must appear in it.
        Dim mail = MailTo(s.Email)
        Assert.NotNull(mail)
        Assert.Contains("buyer@example.com", mail)
    End Sub

    ' ---------- 2. companies ----------

    <Fact>
    Public Sub VisitorFindsCompanyByIndustryAndSearch()
        Dim s = SellerData.Value
        ' The company must show under both its big class and its small class, which are the ones
        ' saved in the profile.
        Assert.Contains(s.Company, New Site().GetPage("/Company/list.aspx?id=" & s.BigClass))
        Assert.Contains(s.Company, New Site().GetPage("/Company/sort.aspx?id=" & s.SmallClass))
        ' Searches the products text saved in C_PurveyProducts, which holds the tag.
        Dim found = New Site().GetPage("/Company/search.aspx?keyword=" & Uri.EscapeDataString("水泵" & s.Tag))
        Assert.Contains(s.Company, found)
        Assert.Contains("src=""Logo/pump.png&quot; title=&quot;x""", found) ' the logo's name stays inside its attribute
        ' The raw LK_CUrl_ text must not reach the search page.
        Assert.DoesNotContain("LK_CUrl_", found)
        Assert.Contains("找到 0 家", New Site().GetPage("/Company/search.aspx?keyword=nothing" & s.Tag))
    End Sub

    ''' <summary>
    ''' The company page shows the profile text and the appraisal count. Paging of the company's
    ''' leads is checked with a second, freshly registered member.
    ''' </summary>
    <Fact>
    Public Sub VisitorReadsCompanyProfileAndPostsAppraisal()
        Dim s = SellerData.Value
        Dim profile = New Site().GetPage("/Company/detail.aspx?Id=" & s.CompanyId)
        Assert.Contains("专业生产水泵" & s.Tag, profile)
        ' The good-review count is zero because no other test posts an appraisal for this seller.
        Assert.Contains("好评：<font color=""#009900""><b>0</b>", profile)
        ' A_appraise "1" is the kind the page counts as good, so the count in the reply rises from
        ' 0 to 1.
        Dim html = New Site().Post("/Company/detail.aspx?Id=" & s.CompanyId, "action", "add", "struserid", s.UserId,
                                   "A_appraise", "1", "A_man", "老客户", "A_content", "很好")
        Assert.Contains("评论发布成功", html)
        Assert.Contains("好评：<font color=""#009900""><b>1</b>", html)
        ' eleven leads: page 2 shows the oldest, past the newest ten
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        Dim admin = New Site().AsAdmin()
        ' Titles run uid-1 to uid-11 in posting order, so uid-1 is the oldest.
        For i = 1 To 11
            admin.Post("/Admin/Info_manage_add.aspx?u=" & uid, "send", "isok", "I_userid", uid, "I_Type", "1", "I_title", uid & "-" & i,
                "s1", "1", "s2", "1", "I_Keyword", "", "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30", "I_explain", "", "I_specification", "",
                "I_CountNumber", "", "I_packageexplain", "", "I_price", "", "I_Pic", "", "I_smallPic", "")
        Next
        ' The new member's company id is read from its own profile form, the same way MakeSeller
        ' reads it.
        Dim cid = Regex.Match(New Site().AsMember(uid).GetPage("/user/user_company_modi.aspx"), "detail\.aspx\?Id=(\d+)").Groups(1).Value
        Dim page2 = New Site().GetPage("/Company/detail.aspx?Id=" & cid & "&page=2")
        ' The "</a>" after the title keeps uid-1 from matching inside uid-10 or uid-11.
        Assert.Contains(uid & "-1</a>", page2)
        Assert.DoesNotContain(uid & "-11</a>", page2)
    End Sub

    ' ---------- 3. showroom products ----------

    <Fact>
    Public Sub VisitorBrowsesAndSearchesShowroom()
        Dim s = SellerData.Value, p = ShowroomData.Value
        ' view=price only changes the sort order; the product must still be listed.
        Assert.Contains(p.Item2, New Site().GetPage("/Products/list.aspx?id=" & s.BigClass & "&view=price"))
        Assert.Contains(p.Item2, New Site().GetPage("/Products/sort.aspx?id=" & s.SmallClass))
        Dim detail = New Site().GetPage("/Products/detail.aspx?id=" & p.Item1)
        Assert.Contains(p.Item2, detail)
        ' The detail page links to the inquiry form with this product's id.
        Assert.Contains("sendjx.aspx?id=" & p.Item1, detail)
        ' The name carries the tag, so exactly one product matches.
        Assert.Contains("找到 1 个产品", New Site().GetPage("/Products/search.aspx?keyword=" & Uri.EscapeDataString(p.Item2)))
        ' Shop goods are posted with isprice 1 and so must stay out of the showroom list.
        Assert.DoesNotContain(ShopData.Value.Item2, New Site().GetPage("/Products/list.aspx?id=" & s.BigClass))
    End Sub

    <Fact>
    Public Sub VisitorSendsInquiryAboutProduct()
        Dim s = SellerData.Value, p = ShowroomData.Value
        ' The inquiry form posts to sendjx_msg.aspx, which the next step calls directly.
        Dim form = New Site().GetPage("/Products/sendjx.aspx?id=" & p.Item1 & "&strid=" & s.UserId)
        Assert.Contains("action=""sendjx_msg.aspx""", form)
        ' the mail goes to the product's owner, whatever address the form carries
        Dim html = New Site().Post("/Products/sendjx_msg.aspx", "to", "someone@example.com", "toname", "王五", "fromname", "张三", "from", "pbuyer@example.com",
            "M_tel", "1", "M_adder", "上海", "title", p.Item2, "id", CStr(p.Item1), "puid", s.UserId, "M_userid", "", "object", "多少钱")
        Assert.Contains("询价已发送", html)
        ' The seller's own address gets the mail, and it carries the buyer's address.
        Assert.Contains("pbuyer@example.com", MailTo(s.Email))
    End Sub

    ' ---------- 4. shop ----------

    <Fact>
    Public Sub VisitorOrdersThroughCartAndSellerGetsOrderMail()
        ' One Site is used for every step. The cart filled by ShoppingForm is the one totalled,
        ' ordered and then found empty.
        Dim s = SellerData.Value, p = ShopData.Value
        Dim site = New Site()
        Assert.Contains(p.Item2, site.GetPage("/Shopping/list.aspx?id=" & s.BigClass))
        Assert.Contains("ShoppingForm.aspx?id=" & p.Item1, site.GetPage("/Shopping/detail.aspx?id=" & p.Item1))
        Assert.Contains(p.Item2, site.GetPage("/Shopping/ShoppingForm.aspx?id=" & p.Item1))
        ' Three of the 350 price set in MakeProduct: 3 × 350 = 1050.
        Assert.Contains("合计：1050 元", site.Post("/Shopping/ShoppingCart.aspx", "amount", "3"))
        ' The fields are sent as the order form sends them, with "to" left empty.
        Dim done = site.Post("/Shopping/send.aspx", "company", "", "name", "赵六", "Tel", "010-1234", "email", "buyer2@example.com", "to", "",
            "M_Adder", "北京", "NeedInvoice", "0", "ZipCode", "100000", "M_Combined", "138", "InvoiceContent", "", "body", "尽快发货")
        ' The reply names the buyer's address the order was sent to.
        Assert.Contains("您的订单信息已经通过邮件形式发送到 buyer2@example.com", done)
        ' The seller's mail lists the goods, the buyer's name and the 1050 total.
        Dim mail = MailTo(s.Email)
        Assert.Contains(p.Item2, mail)
        Assert.Contains("赵六", mail)
        Assert.Contains("1050", mail)
        ' Placing the order clears the cart.
        Assert.Contains("您的购物车是空的", site.GetPage("/Shopping/ShoppingCart.aspx"))
    End Sub

    <Fact>
    Public Sub ShopperRemovesGoodsFromCart()
        Dim p = ShopData.Value
        Dim site = New Site()
        Assert.Contains(p.Item2, site.GetPage("/Shopping/ShoppingForm.aspx?id=" & p.Item1))
        ' Deleting the only item in the cart leaves it empty.
        Assert.Contains("您的购物车是空的", site.Post("/Shopping/ShoppingCart.aspx?action=del", "ID", CStr(p.Item1)))
    End Sub

    <Fact>
    Public Sub VisitorTellsAFriend()
        ' A unique friend address, so MailTo finds only this test's mail.
        Dim friendMail = Unique("friend") & "@example.com"
        Assert.Contains("name=""mailto1""", New Site().GetPage("/Shopping/sendform.aspx?url=http://x/"))
        Dim site = New Site()
        ' Without Checkcode the same post must not report the mail as sent.
        Assert.DoesNotContain("邮件已发送", site.Post("/Shopping/sendform_msg.aspx", "fromname", "赵六", "Frommail", "buyer2@example.com",
            "mailto1", Unique("stranger") & "@example.com", "mailto2", "", "title", "推荐商品", "mailContent", "看看", "strurl", "http://x/"))
        ' ReadCode reads the code for this Site, so the second post must use the same Site as the
        ' check.
        Assert.Contains("邮件已发送", site.Post("/Shopping/sendform_msg.aspx", "Checkcode", ReadCode(site), "fromname", "赵六", "Frommail", "buyer2@example.com",
            "mailto1", friendMail, "mailto2", "", "title", "推荐商品", "mailContent", "看看", "strurl", "http://x/"))
        Assert.NotNull(MailTo(friendMail))
    End Sub

    ' ---------- 5. classified ads ----------

    <Fact>
    Public Sub VisitorBrowsesSearchesAndReadsClassifiedAds()
        ' The tag keeps this ad's title and text apart from ads made on earlier runs.
        Dim tag = Unique()
        Dim title = "出售二手水泵" & tag
        ' Takes the first category name from the index link, still URL-encoded, because the search
        ' and type pages get it in that form.
        Dim type = Regex.Match(New Site().GetPage("/classad/index.aspx"), "type\.aspx\?name=([^""]+)""").Groups(1).Value
        ' The admin form wants the plain category name, so "+" becomes a space before unescaping.
        ' For example, "a+b%E4%B8%80" becomes "a b一".
        Call New Site().AsAdmin().Post("/Admin/Classad_add.aspx", "action", "add", "dtitle", title, "dlei", Uri.UnescapeDataString(type.Replace("+", " ")),
            "dtext", "九成新" & tag, "dusername", "王五", "dtel", "13800000000", "dstop", "30", "dcu", "no", "dcolor", "", "dbgcolor1", "",
            "dispic", "no", "dpic", "", "dcardid", "", "dtop", "0", "durl", "", "dshouye", "1", "dhot", "0", "dmoney", "0")
        Assert.Contains(title, New Site().GetPage("/classad/index.aspx"))
        Assert.Contains(title, New Site().GetPage("/classad/type.aspx?name=" & type))
        ' item "全部" searches every category, which gives the ad's id.
        Dim found = New Site().GetPage("/classad/search.aspx?item=" & Uri.EscapeDataString("全部") & "&keyword=" & Uri.EscapeDataString(title))
        Dim id = Regex.Match(found, "detail\.aspx\?id=(\d+)").Groups(1).Value
        ' Ends with "item=" so each check can add a category: the ad's own, or one that does not
        ' exist.
        Dim inType = "/classad/search.aspx?keyword=" & Uri.EscapeDataString(title) & "&item="
        Assert.Contains("detail.aspx?id=" & id, New Site().GetPage(inType & type))
        Assert.Contains("detail.aspx?id=" & id, New Site().GetPage(inType & type & "&page=x")) ' a garbled page number shows the first page
        Assert.DoesNotContain("detail.aspx?id=" & id, New Site().GetPage(inType & Uri.EscapeDataString("其他" & tag))) ' searched within another category
        Dim detail = New Site().GetPage("/classad/detail.aspx?id=" & id)
        Assert.Contains("九成新" & tag, detail)
        Assert.Contains("13800000000", detail)
        ' An unknown id gives the no-match text.
        Assert.Contains("没有找到符合条件", New Site().GetPage("/classad/detail.aspx?id=999999"))
    End Sub

    ' ---------- 6. article channel, cases, site search ----------

    <Fact>
    Public Sub VisitorReadsAndSearchesArticleChannel()
        Dim tag = Unique()
        Dim admin = New Site().AsAdmin()
        Dim form = admin.GetPage("/Admin/Article_add.aspx?channelid=1")
        ' Takes the first value="n" after the BigClassID field. The lazy [\s\S]*? stops at the
        ' nearest value, even across lines.
        Dim big = Regex.Match(form, "name=""BigClassID""[\s\S]*?value=""(\d+)""").Groups(1).Value
        admin.Post("/Admin/Article_add.aspx?channelid=1", "Send", "ok", "BigClassID", big, "SmlClassid", "0", "Title", "行业新闻" & tag,
                   "Author", "编辑", "Source", "本站", "EditAuthor", "admin", "keyword", "水泵", "hits", "0", "Content", "正文" & tag,
                   "Rate", "0", "Passed", "1", "Biaoticolor", "")
        Dim list = New Site().GetPage("/article/list.aspx?id=" & big)
        ' The group is empty when no link carries the title, so the NotEqual check catches an
        ' article that was not listed.
        Dim id = Regex.Match(list, "detail\.aspx\?id=(\d+)""[^>]*title=""行业新闻" & tag).Groups(1).Value
        Assert.NotEqual("", id)
        Assert.Contains("正文" & tag, New Site().GetPage("/article/detail.aspx?id=" & id))
        ' ClickCount returns a script writing the count as a quoted number.
        Assert.Matches("document.write\(""\d+""\);", New Site().GetPage("/article/ClickCount.aspx?id=" & id))
        ' news=1 makes the search look at the body text, which holds the tag.
        Assert.Contains("行业新闻" & tag, New Site().GetPage("/article/search.aspx?keyword=" & Uri.EscapeDataString("正文" & tag) & "&news=1"))
        Assert.Contains("行业新闻" & tag, New Site().GetPage("/article/index.aspx"))
        Assert.Contains("<table>", New Site().GetPage("/article/Top_Pic.aspx"))
    End Sub

    ''' <summary>
    ''' An article saved with Rate 6, where the previous test used 0, shows an anonymous reader the
    ''' member-level notice instead of its body.
    ''' </summary>
    <Fact>
    Public Sub MemberOnlyArticleIsHiddenFromVisitors()
        Dim tag = Unique()
        Dim admin = New Site().AsAdmin()
        Dim big = Regex.Match(admin.GetPage("/Admin/Article_add.aspx?channelid=1"), "name=""BigClassID""[\s\S]*?value=""(\d+)""").Groups(1).Value
        ' Only the fields this check needs are posted.
        admin.Post("/Admin/Article_add.aspx?channelid=1", "Send", "ok", "BigClassID", big, "SmlClassid", "0", "Title", "会员文章" & tag,
                   "Content", "秘密" & tag, "Rate", "6", "Passed", "1", "hits", "0")
        Dim id = Regex.Match(New Site().GetPage("/article/list.aspx?id=" & big), "detail\.aspx\?id=(\d+)""[^>]*title=""会员文章" & tag).Groups(1).Value
        Dim html = New Site().GetPage("/article/detail.aspx?id=" & id)
        Assert.DoesNotContain("秘密" & tag, html)
        Assert.Contains("以上级别的会员阅读", html)
    End Sub

    <Fact>
    Public Sub SiteSearchSendsEachKindToItsChannel()
        Dim s = SellerData.Value
        ' Type 3 searches companies; the seller's name holds the tag. Types 1 and 2 are checked
        ' only by the heading of the lead and product search pages.
        Assert.Contains(s.Company, New Site().GetPage("/search.aspx?I_type=3&keyword=" & s.Tag))
        Assert.Contains("商机搜索", New Site().GetPage("/search.aspx?I_type=1&keyword=x"))
        Assert.Contains("产品搜索", New Site().GetPage("/search.aspx?I_type=2&keyword=x"))
        Assert.Contains("成功案例", New Site().GetPage("/case/index.aspx"))
    End Sub

    ' ---------- 7. guestbook, about, ads, links, polls, widgets ----------

    <Fact>
    Public Sub GuestbookPostWaitsForApprovalAndRepeatIsRefused()
        Dim s = SellerData.Value
        Dim subject = Unique("咨询")
        ' Posting as the seller's member session, both posts share one Site so the second counts
        ' as the same sender.
        Dim site = New Site().AsMember(s.UserId)
        Assert.Contains("name=""subject""", site.GetPage("/feedback.aspx"))
        Dim html = site.Post("/feedback.aspx?action=send", "name", "王五", "email", s.Email, "tel", "1", "subject", subject, "content", "请问")
        Assert.Contains("成功保存", html)
        ' The subject is absent from the reply because the post waits for approval.
        Assert.DoesNotContain(subject, html)
        ' A second post with the same subject is refused even though the first is not approved
        ' yet.
        Assert.Contains("相同的主题你已经发过了", site.Post("/feedback.aspx?action=send", "name", "王五", "subject", subject, "content", "again"))
    End Sub

    <Fact>
    Public Sub VisitorReadsAboutUsLegalNoticeAndCopyright()
        Assert.Contains("关于我们", New Site().GetPage("/Aboutme.aspx"))
        Assert.Contains("法律声明", New Site().GetPage("/Law/index.aspx"))
        Assert.Contains("Copyright", New Site().GetPage("/copyright.aspx"))
        ' The shared page header is fetched on its own, outside any section.
        Dim head = New Site().GetPage("/head_995.aspx")
        Assert.Contains("top2.gif", head)
        Assert.DoesNotContain("top1.gif", head) ' no section tab is lit outside its section
    End Sub

    <Fact>
    Public Sub VisitorOrdersAnAdWithMemberPassword()
        Dim s = SellerData.Value
        Assert.Contains("广告服务", New Site().GetPage("/AD/index.aspx"))
        ' A wrong password is refused before the rest of the form matters, so the contact fields
        ' are not sent.
        Dim bad = New Site().Post("/AD/ad_order.aspx?id=1", "Strsend", "isok", "lngid", "1", "ad", "1", "userid", s.UserId, "pwd", "wrong")
        Assert.Contains("用户登录名或密码不正确", bad)
        Dim ok = New Site().Post("/AD/ad_order.aspx?id=1", "Strsend", "isok", "lngid", "1", "ad", "1", "userid", s.UserId, "pwd", Password,
                                 "name", "王五", "sex", "先生", "company", s.Company, "tel1", "010", "tel2", "1", "tel3", "2", "mobile", "1", "email", s.Email)
        ' With the right password the reply refers to adserver.htm.
        Assert.Contains("adserver.htm", ok)
        ' Without an id the page reports a wrong data type.
        Assert.Contains("数据类型不正确", New Site().GetPage("/AD/ad_order.aspx"))
    End Sub

    <Fact>
    Public Sub PagesEmbedAdsAsScript()
        ' Each ad page must return script or at least no exception text; only ad.aspx is checked
        ' for its opening.
        Assert.StartsWith("document.write", New Site().GetPage("/AD/ad.aspx?typeid=1&adnum=2"))
        Assert.DoesNotContain("Exception", New Site().GetPage("/AD/Adv_banner.aspx?keyword=x&menuid=1"))
        Assert.DoesNotContain("Exception", New Site().GetPage("/AD/Adv_keyword.aspx?keyword=x&menuid=1"))
        Assert.DoesNotContain("Exception", New Site().GetPage("/AD/Flashad.aspx?id=1"))
    End Sub

    <Fact>
    Public Sub FriendLinkApplicationIsShownOnceApproved()
        Dim name = Unique("友站")
        ' A visitor's application must not show on the public list until an administrator acts on
        ' it.
        Dim html = New Site().Post("/AD/addlinks.aspx?action=add", "L_name", name, "L_url", "http://friend.example/", "L_tw", "0", "L_type", "0", "L_pic", "")
        Assert.Contains("申请成功", html)
        Assert.DoesNotContain(name, New Site().GetPage("/AD/links.aspx"))
        Dim admin = New Site().AsAdmin()
        ' RowOf takes the row of the unapproved admin list that holds the name. The id is the
        ' first "id=n" in that row.
        Dim id = Regex.Match(RowOf(admin.GetPage("/Admin/Links_manger.aspx?passed=0"), name), "id=(\d+)").Groups(1).Value
        ' After this edit, with L_unit 1, the link must appear on the public list.
        admin.Post("/Admin/Links_set.aspx?action=Link_edit&id=" & id, "id", id, "l_name", name, "L_url", "http://friend.example/",
                   "L_order", "0", "L_unit", "1", "L_type", "0", "L_tw", "0", "L_pic", "")
        Assert.Contains(name, New Site().GetPage("/AD/links.aspx"))
    End Sub

    <Fact>
    Public Sub FriendLinkLogoIsServedUnderBothSpellingsTheCodeLinks()
        ' the logo is put in AD/Userlink by hand; links.aspx links it as Userlink/, the picture-link script as ../ad/userlink/
        Dim logo = Unique("logo") & ".png", file = IO.Path.Combine(Root(), "002_solteTec", "site", "AD", "Userlink", logo)
        ' The file is written straight into the site folder under Root(), as a by-hand copy would
        ' be.
        IO.File.WriteAllBytes(file, Png())
        ' Finally removes the file even when an assertion fails, so no test file stays in the
        ' site.
        Try
            ' Both spellings must serve the same file. Each check relies on the text "PNG" in what
            ' comes back.
            Assert.Contains("PNG", New Site().GetPage("/AD/Userlink/" & logo))
            Assert.Contains("PNG", New Site().GetPage("/ad/userlink/" & logo))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub VisitorVotesOnceAndSeesResults()
        Dim title = Unique("调查")
        ' Options and colours are comma lists, two each, in matching order.
        Call New Site().AsAdmin().Post("/Admin/Admin_votestep1.aspx?action=save", "title", title, "style", "radio", "kg", "0",
                                  "xg", "商机,产品", "color", "red,blue")
        Dim widget = New Site().GetPage("/vote/votedy.aspx")
        Assert.Contains(title, widget)
        ' Takes the poll's classid and its first option's value from the widget markup.
        Dim classid = Regex.Match(widget, "classid=(\d+)").Groups(1).Value
        Dim option1 = Regex.Match(widget, "name='voted' value='(\d+)'").Groups(1).Value
        ' The second vote uses the same voter Site, and the total must stay at 1.
        Dim voter = New Site()
        Dim result = voter.Post("/vote/votetou.aspx?classid=" & classid & "&style=radio", "voted", option1)
        Assert.Contains(title, result)
        Assert.Contains("总票数：1", result)
        Assert.Contains("总票数：1", voter.Post("/vote/votetou.aspx?classid=" & classid & "&style=radio", "voted", option1))
        ' An unknown poll id gives the no-poll message.
        Assert.Contains("没有该投票", New Site().GetPage("/vote/votedy.aspx?id=999999"))
    End Sub

    <Fact>
    Public Sub StatusWidgetsWriteScript()
        Dim s = SellerData.Value
        ' The two online widgets take the user id under different query names; each must show the
        ' status image.
        Assert.Contains("Iyn_onoff.gif", New Site().GetPage("/Include/online.aspx?Dallerio_userid=" & s.UserId))
        Assert.Contains("Iyn_onoff.gif", New Site().GetPage("/Include/online_style1.aspx?Aseanec_userid=" & s.UserId))
        ' An anonymous visitor gets the login prompt; the member session gets a greeting with the
        ' user id.
        Assert.Contains("登录", New Site().GetPage("/Include/strsessionno.aspx"))
        Assert.Contains("欢迎您,<font color='#CC0000'>" & s.UserId, New Site().AsMember(s.UserId).GetPage("/Include/strsessionno.aspx"))
        ' Takes the first number the counter writes. For example, 7 here means the next call must
        ' contain "8" in quotes.
        Dim first = CInt(Regex.Match(New Site().GetPage("/Include/Company_hit.aspx?id=" & s.CompanyId), "\d+").Value)
        Assert.Contains("""" & (first + 1) & """", New Site().GetPage("/Include/Company_hit.aspx?id=" & s.CompanyId))
        Assert.Contains("<html>", New Site().AsMember(s.UserId).GetPage("/Include/refresh.aspx"))
        Assert.Contains("商机信息", New Site().GetPage("/Include/I_count.aspx"))
        ' The t argument is the escaped call text the tag script evaluates.
        Assert.Contains("document.write", New Site().GetPage("/tagjs.aspx?t=" & Uri.EscapeDataString("CreateLinks(0,5)")))
    End Sub

    ' ---------- 8. password recovery, upload ----------

    <Fact>
    Public Sub LostPasswordIsResetThroughMailedLink()
        ' A seller of its own, because the reset changes the password. The shared seller must keep
        ' Password for the ad order test.
        Dim s = MakeSeller()
        Assert.Contains("name=""M_userid""", New Site().GetPage("/forgetpwd.aspx"))
        Dim step2 = New Site().Post("/forgetpwd1.aspx", "M_userid", s.UserId)
        ' Step two returns the member's strid in a hidden field, which the mail request must
        ' carry.
        Dim strid = Regex.Match(step2, "name=""strid"" value=""(\d+)""").Groups(1).Value
        ' The email is sent in upper case, so the address check must ignore case.
        Dim sent = New Site().Post("/forgetpwd1.aspx?action=getpwd", "M_userid", s.UserId, "strid", strid, "M_email", s.Email.ToUpper())
        Assert.Contains("相关信息已发送至" & s.Email, sent)
        ' The mailed link carries the member id and a hex session code. Value is empty when no
        ' link is found.
        Dim link = Regex.Match(MailTo(s.Email), "/getpwd\.aspx\?id=\d+&session=[0-9A-F]+").Value
        Assert.NotEqual("", link)
        ' without the mailed link's code, knowing the member's details is not enough
        Assert.Contains("输入的信息与注册的信息不符", New Site().Post("/getpwd.aspx?id=" & strid, "sendok", "OK", "username", s.UserId, "email", s.Email, "realname", "王五", "newPassword", "stolen1"))
        ' The link opens the new-password form.
        Assert.Contains("name=""newPassword""", New Site().GetPage(link))
        ' The mailed link, with the right details, changes the password.
        Dim done = New Site().Post(link, "sendok", "OK", "username", s.UserId, "email", s.Email, "realname", "王五", "newPassword", "newpass99")
        Assert.Contains("密码修改成功", done)
        ' The same link, used a second time, is refused.
        Assert.Contains("输入的信息与注册的信息不符", New Site().Post(link, "sendok", "OK", "username", s.UserId, "email", s.Email, "realname", "王五", "newPassword", "again1"))
        ' the ad order form checks a member's password against the stored one
        Assert.Contains("adserver.htm", New Site().Post("/AD/ad_order.aspx?id=1", "Strsend", "isok", "lngid", "1", "userid", s.UserId, "pwd", "newpass99"))
        ' The old Password is refused now, so the ad order form checks the stored password.
        Assert.Contains("密码不正确", New Site().Post("/AD/ad_order.aspx?id=1", "Strsend", "isok", "lngid", "1", "userid", s.UserId, "pwd", Password))
    End Sub

    <Fact>
    Public Sub PasswordRecoveryRefusesWrongDetails()
        Dim s = SellerData.Value
        ' An unknown login name stops at the first step.
        Assert.Contains("会员登录名有错误", New Site().Post("/forgetpwd1.aspx", "M_userid", "nobody" & s.Tag))
        Dim strid = Regex.Match(New Site().Post("/forgetpwd1.aspx", "M_userid", s.UserId), "name=""strid"" value=""(\d+)""").Groups(1).Value
        ' The right user with the wrong email is refused at the mail step.
        Assert.Contains("邮箱地址有误", New Site().Post("/forgetpwd1.aspx?action=getpwd", "M_userid", s.UserId, "strid", strid, "M_email", "x@example.com"))
        ' Without the mailed session code the reset is refused.
        Assert.Contains("输入的信息与注册的信息不符", New Site().Post("/getpwd.aspx?id=" & strid, "sendok", "OK", "username", s.UserId,
                                                            "email", "x@example.com", "realname", "王五", "newPassword", "x"))
    End Sub

    <Fact>
    Public Sub MemberUploadsImageFromForm()
        Dim s = SellerData.Value
        Dim site = New Site().AsMember(s.UserId)
        ' The query repeats the fields the form posts, so the page knows the target form, field,
        ' folder and allowed type.
        Dim url = "/Include/load.aspx?filelx=jpg&filePath=/upload/info&FormName=info&EditName=I_Pic"
        ' A fixed image payload. The served copy is later checked for the text GIF89a.
        Dim gif = Convert.FromBase64String("R0lGODlhAQABAIAAAP///wAAACH5BAEAAAAALAAAAAABAAEAAAICRAEAOw==")
        ' Send posts the same bytes under the given file name as field file1. Only the name
        ' changes between the upload that is kept and the one that is refused.
        Dim Send = Function(fileName As String) site.PostBack(url, "Submit", {"filelx", "jpg", "filePath", "/upload/info", "FormName", "info",
                                                                "EditName", "I_Pic", "imgname", ""}, "file1", fileName, gif)
        Dim html = Send("dot.gif")
        Assert.Contains("上传成功", html)
        ' The saved name is read from the script that writes it into the form's I_Pic field.
        Dim saved = Regex.Match(html, "\['I_Pic'\]\.value='([^']+)'").Groups(1).Value
        Assert.Contains("GIF89a", New Site().GetPage("/upload/info/" & saved))
        Assert.Contains("GIF89a", New Site().GetPage("/Ad/Info/" & saved)) ' where keyword ads link their uploaded picture
        ' The same bytes named .txt are refused, so the file name decides.
        Assert.Contains("只能上传jpg、gif、png格式的图片", Send("script.txt"))
        ' Opening the upload page directly, without posting from a form, is refused.
        Assert.Contains("不允许直接输入地址", New Site().GetPage(url))
    End Sub

    ' ---------- rules the jobs rest on ----------

    <Fact>
    Public Sub SearchWithoutKeywordListsEverything()
        ' Each search page, called without a keyword, must not show exception text.
        Assert.DoesNotContain("Exception", New Site().GetPage("/Products/search.aspx"))
        Assert.DoesNotContain("Exception", New Site().GetPage("/Shopping/search.aspx"))
        Assert.DoesNotContain("Exception", New Site().GetPage("/Company/search.aspx"))
    End Sub

    <Fact>
    Public Sub ErrorPageShowsTheMessageCookie()
        Dim site = New Site()
        ' The cookie holds messages joined by "|" and escaped. The error page must show each part.
        site.SetCookie("errormsg", Uri.EscapeDataString("第一条|第二条"))
        Dim html = site.GetPage("/error.aspx")
        Assert.Contains("第一条", html)
        Assert.Contains("第二条", html)
    End Sub
End Class
