Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit
Imports b2b.Tests.Site

''' <summary>
''' Member mini-sites (SiteMB/page1 copied into Member/&lt;userid&gt;/), the jobs channel with its job seekers,
''' and the web messenger (SMS/). Data is made through the site's own pages.
''' </summary>
Public Class MiniSiteJobsTests

    ' ---------- data made through the site ----------

    ''' <summary>A member raised to level 6 by the administrator who has built the mini-site once; shared by the mini-site tests.</summary>
    Private Shared ReadOnly OwnerData As New Lazy(Of String)(AddressOf MakeOwner)

    ''' <summary>
    ''' The level is set before the company page is requested, so that request is made by a level-6
    ''' member. The id is returned so the Lazy can hand the same owner to every mini-site test.
    ''' </summary>
    Private Shared Function MakeOwner() As String
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        SetLevel(id, 6)
        site.AsMember(id).GetPage("/user/User_company_html.aspx")
        Return id
    End Function

    ''' <summary>
    ''' Builds a path under the member's folder. For example, owner "u1" and page "index.html" give
    ''' "/Member/u1/index.html". Query strings ride along inside page.
    ''' </summary>
    Private Shared Function Mini(ByVal owner As String, ByVal page As String) As String
        Return "/Member/" & owner & "/" & page
    End Function

    ''' <summary>A product of the member (isprice 0 showroom, 1 shop; safe 1 = encrypted) published by its member form.</summary>
    Private Shared Function AddProduct(ByVal owner As String, ByVal name As String, ByVal isprice As Integer, ByVal safe As Integer) As String
        ' Every field but the name, description, P_safe and Isprice is fixed, so products differ
        ' only by those; the two integers are sent as strings through CStr.
        Dim html = New Site().AsMember(owner).PostFrom("/user/User_products_edit.aspx", "send", "isok", "ID", "0",
            "P_name", name, "P_pattern", "XB-1", "P_from", "深圳", "s1", "1", "s2", "1", "P_Keyword", "泵", "P_KeywordB", "",
            "P_KeywordC", "", "P_Explain", "说明" & name, "P_Pic", "", "P_smallPic", "", "P_MyClassID", "0", "P_M_Habitus", "6",
            "P_safe", CStr(safe), "P_mb_tj", "0", "P_price", "350", "P_danwei", "台", "P_type", "0", "Isprice", CStr(isprice))
        ' Stops here with the whole response when the success text is absent, so a later empty id
        ' is not blamed on the listing pages.
        If Not html.Contains("产品修改成功") Then Throw New InvalidOperationException("product failed: " & html)
        ' The id is read back from the public listing: Shopping.aspx when isprice is 1, otherwise
        ' Products.aspx. The pattern ties a detail link to the font tag that starts with the name.
        ' When nothing matches, Groups(1).Value is an empty string, which callers test with
        ' NotEqual.
        Return Regex.Match(New Site().GetPage(Mini(owner, If(isprice = 1, "Shopping", "Products") & ".aspx?userid=" & owner)),
                           "detail\.aspx\?id=(\d+)'><font[^>]*>" & name).Groups(1).Value
    End Function

    ''' <summary>A job ad of the member, posted through the member centre; returns its id.</summary>
    Private Shared Function AddJobAd(ByVal owner As String, ByVal job As String) As String
        ' Call is needed because a statement in VB cannot begin with a New expression; the
        ' response is ignored and the id is found from the jobs list instead.
        Call New Site().AsMember(owner).PostFrom("/user/User_work_add.aspx", "send", "add", "job", job, "zpnum", "3", "city", "北京", "zptext", "要求" & job)
        ' The jobs list writes its links with an HTML-escaped ampersand, so the pattern must
        ' contain &amp; rather than a bare & to match "job.aspx?uid=<owner>&amp;id=<n>".
        Return Regex.Match(New Site().GetPage("/jobs/jobs.aspx"), "job\.aspx\?uid=" & owner & "&amp;id=(\d+)").Groups(1).Value
    End Function

    ''' <summary>A job seeker who signed up and signed in (cookie kept by the site object).</summary>
    Private Shared Function SignUpSeeker(ByVal site As Site, Optional ByVal password As String = "pw1234", Optional ByVal prefix As String = "js") As String
        ' The same uname is used for the e-mail address, giving "<uname>@example.com".
        Dim uname = Unique(prefix)
        site.Post("/jobs/Member.aspx", "send", "isok", "uname", uname, "pwd", password, "email", uname & "@example.com")
        ' Sign-in happens on the same Site object that signed up, so the person pages that callers
        ' request next are served to this seeker.
        site.Post("/jobs/person/checklogin.aspx", "uname", uname, "pwd", password)
        Return uname
    End Function

    ''' <summary>The three résumé steps of a signed-in seeker; returns the person id shown in the channel.</summary>
    Private Shared Function FileResume(ByVal site As Site, ByVal name As String, ByVal job As String) As String
        ' The three steps are posted in order on the signed-in site; the name given here is what
        ' the public list shows later.
        site.Post("/jobs/person/register.aspx", "iname", name, "sex", "男", "bday", "1990-01-01", "edu", "本科", "school", "清华")
        site.Post("/jobs/person/register2.aspx", "gzjl", "五年经验", "language", "英语", "computer", "熟练")
        site.Post("/jobs/person/register3.aspx", "cname", name, "job", job, "gzdd", "北京", "phone", "010-1234")
        ' A fresh visitor Site reads the public persons list, and the pattern requires the link
        ' text to be exactly the name between ">" and "<", so a longer name that merely contains
        ' it does not match.
        Return Regex.Match(New Site().GetPage("/jobs/persons.aspx"), "person\.aspx\?id=(\d+)"">" & name & "<").Groups(1).Value
    End Function

    ' ---------- member mini-site ----------

    <Fact>
    Public Sub VisitorBrowsesMiniSiteProductsAndShop()
        ' The first Value runs MakeOwner; later tests reuse that member, so records pile up under
        ' one owner and every assertion keys on a Unique title. A Lazy built from a function alone
        ' is thread-safe and caches an exception too, so a failed MakeOwner fails all of these
        ' tests.
        Dim owner = OwnerData.Value
        ' The home page is the static index.html in the member folder, read by an anonymous
        ' visitor.
        Dim home = New Site().GetPage(Mini(owner, "index.html"))
        Assert.Contains("Company " & owner, home)
        Assert.Contains("Products.aspx?userid=" & owner, home)
        Assert.Contains("Shopping.aspx?userid=" & owner, home)
        Dim showroom = Unique("展品")
        Dim pid = AddProduct(owner, showroom, 0, 0)
        Assert.NotEqual("", pid)
        Assert.Contains("说明" & showroom, New Site().GetPage(Mini(owner, "Products_detail.aspx?id=" & pid)))
        Dim goods = Unique("商品")
        Dim gid = AddProduct(owner, goods, 1, 0)
        ' A shop item (isprice 1) must stay off the showroom listing, which shows only isprice 0
        ' products.
        Assert.DoesNotContain(goods, New Site().GetPage(Mini(owner, "Products.aspx?userid=" & owner)))
        Dim detail = New Site().GetPage(Mini(owner, "Shopping_detail.aspx?id=" & gid))
        Assert.Contains(goods, detail)
        ' The shop detail page links to the central order form with the same product id.
        Assert.Contains("/Shopping/ShoppingForm.aspx?id=" & gid, detail)
    End Sub

    <Fact>
    Public Sub VisitorReadsMiniSiteOffersAndBuyOffers()
        Dim owner = OwnerData.Value
        Dim member = New Site().AsMember(owner)
        Dim sale = Unique("供应"), buy = Unique("求购")
        ' Type "1" is posted as the sale offer and type "2" as the buy offer; each pass runs the
        ' same post, check and approval.
        For Each t In {Tuple.Create("1", sale), Tuple.Create("2", buy)}
            member.PostFrom("/user/user_info_add.aspx", "send", "isok", "company", "Co", "I_Type", t.Item1, "I_title", t.Item2, "s1", "1", "s2", "1",
                "I_Keyword", "泵", "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30", "I_specification", "DN50", "I_CountNumber", "100",
                "I_packageexplain", "木箱", "I_Pic", "", "I_smallPic", "", "I_explain", "详情" & t.Item2)
            ' The id comes from the member's own list, whose edit links carry an escaped page
            ' parameter before the link text, which must be the title.
            Dim id = Regex.Match(member.GetPage("/user/User_info_list.aspx"), "user_info_Edit.aspx\?Id=(\d+)&amp;page=[^""]*"">" & t.Item2).Groups(1).Value
            ' Before approval the offer must not show on the mini-site's Sale or Buy page.
            Assert.DoesNotContain(t.Item2, New Site().GetPage(Mini(owner, If(t.Item1 = "1", "Sale", "Buy") & ".aspx?userid=" & owner)))
            ' The administrator's shenghe action on that id is what makes the offer public; Call
            ' is needed because the statement starts with New.
            Call New Site().AsAdmin().GetPage("/Admin/Info_manage_update.aspx?action=shenghe&id=" & id)
        Next
        Dim offers = New Site().GetPage(Mini(owner, "Sale.aspx?userid=" & owner))
        ' Sale links use single quotes and a font tag, unlike the double-quoted expo and news
        ' links, so each pattern follows its page's markup.
        Dim offerId = Regex.Match(offers, "Info_detail\.aspx\?id=(\d+)'><font[^>]*>" & sale).Groups(1).Value
        Assert.NotEqual("", offerId)
        Assert.Contains("详情" & sale, New Site().GetPage(Mini(owner, "Info_detail.aspx?id=" & offerId)))
        Dim buys = New Site().GetPage(Mini(owner, "Buy.aspx?userid=" & owner))
        Assert.Contains(buy, buys)
        ' Buy.aspx must list only type-2 offers, so the sale title must be absent.
        Assert.DoesNotContain(sale, buys)
    End Sub

    <Fact>
    Public Sub VisitorReadsMiniSiteClassifiedAds()
        Dim owner = OwnerData.Value
        Dim title = Unique("分类")
        Call New Site().AsMember(owner).PostFrom("/user/User_classad_add.aspx", "send", "add", "dtitle", title, "dcolor", "", "dbgcolor1", "",
            "dcu", "1", "dlei", "1", "dispic", "0", "dpic", "", "dtext", "内容" & title, "dusername", "张三", "dtel", "123", "dcardid", "", "dstop", "30")
        ' Unlike offers, a classified ad is checked without any administrator step, straight after
        ' the member posts it.
        Dim list = New Site().GetPage(Mini(owner, "ClassAd.aspx?userid=" & owner))
        Dim id = Regex.Match(list, "ClassAd_Detail\.aspx\?id=(\d+)'><font[^>]*>" & title).Groups(1).Value
        Assert.NotEqual("", id)
        Assert.Contains("内容" & title, New Site().GetPage(Mini(owner, "ClassAd_Detail.aspx?id=" & id)))
    End Sub

    <Fact>
    Public Sub VisitorReadsMiniSiteExposHonorsAndJobAds()
        Dim owner = OwnerData.Value
        Dim member = New Site().AsMember(owner)
        Dim expo = Unique("展会"), honor = Unique("证书"), job = Unique("焊工")
        ' The expo dates are fixed future dates, and the honor's date range spans wide around
        ' them; only titles and texts are checked.
        member.PostFrom("/user/User_expo_add.aspx", "Send", "ok", "Title", expo, "Content", "介绍" & expo, "address", "国际展览中心",
                 "Begintime", "2027-01-01", "endtime", "2027-01-03", "front", "主办方", "undertake", "承办方", "linkman", "李四")
        member.PostFrom("/user/user_honor_add.aspx", "send", "isok", "h_name", honor, "h_setup", "认证中心", "h_starttime", "2020-01-01", "h_endtime", "2030-01-01", "h_Pic", "")
        Dim jobId = AddJobAd(owner, job)
        Dim expos = New Site().GetPage(Mini(owner, "Expo.aspx?userid=" & owner))
        ' Expo links are double-quoted with the title right after ">", so the pattern has no font
        ' tag.
        Dim expoId = Regex.Match(expos, "Expo_Detail\.aspx\?id=(\d+)"">" & expo).Groups(1).Value
        Assert.Contains("介绍" & expo, New Site().GetPage(Mini(owner, "Expo_Detail.aspx?id=" & expoId)))
        ' The honor is checked by its issuer text rather than by an id, because the page is read
        ' as one listing.
        Assert.Contains("认证中心", New Site().GetPage(Mini(owner, "Honor.aspx?userid=" & owner)))
        Dim jobs = New Site().GetPage(Mini(owner, "Jobs.aspx?userid=" & owner))
        ' The mini-site's jobs page links to the central jobs channel, with the same escaped
        ' ampersand and the job name as link text.
        Assert.Contains("/jobs/job.aspx?uid=" & owner & "&amp;id=" & jobId & """>" & job, jobs)
    End Sub

    <Fact>
    Public Sub VisitorReachesMiniSiteBySubDomainAndAppliesForFriendLink()
        Dim owner = OwnerData.Value
        Dim frame As String
        ' A raw HttpClient is used because the Host header has to be replaced with
        ' "<owner>.localhost" while the request still goes to BaseUrl. Result blocks until the
        ' response arrives, and the body is decoded as UTF-8.
        Using client As New HttpClient()
            Dim request = New HttpRequestMessage(HttpMethod.Get, Site.BaseUrl & "/dns/default.aspx")
            request.Headers.Host = owner & ".localhost"
            frame = Encoding.UTF8.GetString(client.SendAsync(request).Result.Content.ReadAsByteArrayAsync().Result)
        End Using
        ' The sub-domain page frames the member's static home page.
        Assert.Contains("/Member/" & owner & "/index.html", frame)
        Assert.Contains("/Include/link_js.aspx?userid=" & owner, New Site().GetPage(Mini(owner, "index.html")))
        Dim title = Unique("伙伴")
        ' The link request is posted anonymously, as a visitor of the mini-site would post it.
        Dim html = New Site().Post(Mini(owner, "add_link.aspx?userid=" & owner), "send", "isok", "L_title", title,
                                   "L_comment", "http://partner.example/", "L_type", "0", "L_logo", "")
        Assert.Contains("友情链接添加成功", html)
        ' Right after the request, the link must not appear in the member's link script.
        Assert.DoesNotContain(title, New Site().GetPage("/Include/link_js.aspx?userid=" & owner))
        Dim member = New Site().AsMember(owner)
        ' Singleline lets .*? cross the line breaks between the title cell and its edit link; the
        ' lazy match takes the first edit link after the title.
        Dim id = Regex.Match(member.GetPage("/user/user_website_link.aspx"), title & "</td>.*?user_website_editlink\.aspx\?id=(\d+)", RegexOptions.Singleline).Groups(1).Value
        ' Re-posting the link with L_unit set to 1 is what makes it appear in link_js, as the next
        ' assertions check.
        member.Post("/user/user_website_editlink.aspx?id=" & id, "send", "isok", "id", id, "L_title", title,
                    "L_comment", "http://partner.example/", "L_type", "0", "L_logo", "", "L_unit", "1")
        Dim js = New Site().GetPage("/Include/link_js.aspx?userid=" & owner)
        Assert.Contains(title, js)
        ' The script also carries the apply link back to add_link for this owner.
        Assert.Contains("add_link.aspx?userid=" & owner, js)
    End Sub

    <Fact>
    Public Sub VisitorReadsMiniSiteNewsAndEncryptedProducts()
        Dim owner = OwnerData.Value
        Dim member = New Site().AsMember(owner)
        Dim title = Unique("动态")
        member.PostFrom("/user/User_news_add.aspx", "Send", "ok", "Title", title, "Content", "正文" & title, "Author", "王五", "Source", "本公司",
                 "BigClassID", "0", "SmlClassid", "0")
        Dim news = New Site().GetPage(Mini(owner, "News.aspx?userid=" & owner))
        Dim newsId = Regex.Match(news, "News_Detail\.aspx\?id=(\d+)"">" & title).Groups(1).Value
        Assert.Contains("正文" & title, New Site().GetPage(Mini(owner, "News_Detail.aspx?id=" & newsId)))

        Dim secret = Unique("加密")
        ' The products password is set before the protected product is added, and the visitor uses
        ' the same password below.
        member.PostFrom("/user/User_products_Password.aspx", "send", "isok", "M_safepwd", "sesame")
        ' The id is ignored here because it is read again from the password-protected list.
        AddProduct(owner, secret, 0, 1)
        Dim visitor = New Site()
        ' Without a password, the product list shows the password field.
        Assert.Contains("safe_pwd", visitor.GetPage(Mini(owner, "New_Products.aspx?userid=" & owner)))
        ' The same visitor Site posts the password and then opens the detail page, so whatever
        ' state the post sets is carried into that request.
        Dim list = visitor.Post(Mini(owner, "New_ProductsPwd.aspx?userid=" & owner), "Strsend", "isok", "safe_pwd", "sesame")
        Dim id = Regex.Match(list, "Products_detail\.aspx\?id=(\d+)'><font[^>]*>" & secret).Groups(1).Value
        Assert.NotEqual("", id)
        Assert.Contains("说明" & secret, visitor.GetPage(Mini(owner, "Products_detail.aspx?id=" & id)))
    End Sub

    <Fact>
    Public Sub VisitorPublishesAnAppraisal()
        Dim owner = OwnerData.Value
        Dim man = Unique("客户")
        Dim form = New Site().GetPage(Mini(owner, "Publish.aspx?userid=" & owner))
        ' The form must offer the A_content field before the post is made.
        Assert.Contains("name=""A_content""", form)
        Assert.Contains("发表成功", New Site().Post(Mini(owner, "Publish.aspx?userid=" & owner), "action", "add", "struserid", owner,
                                                  "A_appraise", "1", "A_man", man, "A_content", "服务好" & man))
        Dim html = New Site().GetPage(Mini(owner, "Appraise.aspx?userid=" & owner))
        Assert.Contains("服务好" & man, html)
        Assert.Contains("<td>" & man & "</td>", html)
        ' Appraise_F is given the appraiser's name as userid and must show the same text.
        Assert.Contains("服务好" & man, New Site().GetPage(Mini(owner, "Appraise_F.aspx?userid=" & man)))
    End Sub

    <Fact>
    Public Sub WrongProductsPasswordIsRefused()
        Dim owner = OwnerData.Value
        Dim visitor = New Site()
        ' A wrong password gets an error page.
        Assert.Contains("密码错误", visitor.Post(Mini(owner, "New_ProductsPwd.aspx?userid=" & owner), "Strsend", "isok", "safe_pwd", "wrong"))
        ' After that, the protected list still sends the visitor to the password page, checked
        ' through the Location header.
        Assert.Contains("New_ProductsPwd.aspx?userid=" & owner, visitor.Location(Mini(owner, "New_Products.aspx?userid=" & owner)))
    End Sub

    <Fact>
    Public Sub UnknownCompanyHasNoMiniSite()
        Dim owner = OwnerData.Value
        ' The owner's folder serves the page, but the userid is random, so the company lookup
        ' fails.
        Assert.Contains("该企业不存在", New Site().GetPage(Mini(owner, "add_link.aspx?userid=nobody" & Guid.NewGuid().ToString("N"))))
        Using client As New HttpClient()
            Dim request = New HttpRequestMessage(HttpMethod.Get, Site.BaseUrl & "/dns/default.aspx")
            ' A sub-domain with no member behind it gets the expired-company text.
            request.Headers.Host = "nobody.localhost"
            Assert.Contains("该企业已过期", Encoding.UTF8.GetString(client.SendAsync(request).Result.Content.ReadAsByteArrayAsync().Result))
        End Using
    End Sub

    ' ---------- jobs channel ----------

    <Fact>
    Public Sub VisitorBrowsesTheJobsChannel()
        Dim owner = OwnerData.Value
        Dim job = Unique("fitter")
        ' The ad and the résumé are made first, so the channel home and both searches have fresh
        ' entries to find.
        Dim jobId = AddJobAd(owner, job)
        Dim seeker = New Site()
        SignUpSeeker(seeker)
        Dim name = Unique("求职者")
        Dim personId = FileResume(seeker, name, "车工")
        Dim home = New Site().GetPage("/jobs/index.aspx")
        Assert.Contains(job, home)
        Assert.Contains(name, home)
        Assert.Contains("要求" & job, New Site().GetPage("/jobs/job.aspx?uid=" & owner & "&id=" & jobId))
        Assert.Contains("五年经验", New Site().GetPage("/jobs/person.aspx?id=" & personId))
        ' gzdd=noxz is passed the same way in each channel search, with stype choosing company ads
        ' or persons.
        Assert.Contains(job, New Site().GetPage("/jobs/search.aspx?stype=company&gzdd=noxz&key=" & job))
        Assert.Contains(name, New Site().GetPage("/jobs/search.aspx?stype=person&gzdd=noxz&key=" & name))
        ' The site-wide search with I_type 5 finds job ads and links into the jobs channel.
        Assert.Contains("job.aspx?uid=" & owner & "&amp;id=" & jobId, New Site().GetPage("/search.aspx?I_type=5&keyword=" & job))
    End Sub

    <Fact>
    Public Sub JobSeekerSignsUpAndSignsIn()
        Dim site = New Site()
        Dim uname = Unique("js")
        Assert.Contains("注册成功", site.Post("/jobs/Member.aspx", "send", "isok", "uname", uname, "pwd", "pw1234", "email", uname & "@example.com"))
        Dim main = site.Post("/jobs/person/checklogin.aspx", "uname", uname, "pwd", "pw1234")
        ' The page returned by sign-in greets the user and links to the first résumé step.
        Assert.Contains("欢迎您，" & uname, main)
        Assert.Contains("register.aspx", main)
    End Sub

    <Fact>
    Public Sub JobSeekerKeepsResumeAndAccount()
        Dim site = New Site()
        Dim uname = SignUpSeeker(site, "old123")
        Dim name = Unique("简历")
        FileResume(site, name, "电工")
        Dim cv = site.GetPage("/jobs/person/modify.aspx")
        Assert.Contains(name & " 的求职简历", cv)
        Assert.Contains("电工", cv)
        ' modify=true on the third step updates the résumé; the modify page then shows the new
        ' job.
        site.Post("/jobs/person/register3.aspx?modify=true", "cname", name, "job", "高级电工", "gzdd", "上海")
        Assert.Contains("高级电工", site.GetPage("/jobs/person/modify.aspx"))
        Assert.Contains("密码修改成功", site.Post("/jobs/person/changepwd.aspx", "pwd", "old123", "newpwd", "new456"))
        ' The new password works from a fresh Site, so the change was stored and not only kept in
        ' the session.
        Assert.Contains("欢迎您，" & uname, New Site().Post("/jobs/person/checklogin.aspx", "uname", uname, "pwd", "new456"))
        Assert.DoesNotContain("用户注销成功", site.GetPage("/jobs/person/modify.aspx?del=true")) ' a link from another site
        ' Only the form post from the page deletes the account.
        Assert.Contains("用户注销成功", site.PostFrom("/jobs/person/modify.aspx?del=true"))
        ' After deletion, signing in with the last password fails.
        Assert.Contains("错误的用户名", New Site().Post("/jobs/person/checklogin.aspx", "uname", uname, "pwd", "new456"))
    End Sub

    <Fact>
    Public Sub JobSeekerReadsSiteMail()
        Dim site = New Site()
        SignUpSeeker(site)
        Dim box = site.GetPage("/jobs/person/mailbox.aspx")
        ' A newly signed-up seeker's mailbox already holds a mail; its id is taken from the first
        ' view link.
        Dim id = Regex.Match(box, "viewmail\.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("未读", box)
        Dim other = New Site()
        SignUpSeeker(other)
        ' A second seeker asking for that id is refused, so mail is checked against its owner.
        Assert.Contains("信件不存在", other.GetPage("/jobs/person/viewmail.aspx?id=" & id))
        Assert.Contains("请尽快发布您的求职简历", site.GetPage("/jobs/person/viewmail.aspx?id=" & id))
        ' Viewing the mail flips its state from unread to read.
        Assert.Contains("已读", site.GetPage("/jobs/person/mailbox.aspx"))
        Assert.Contains("信件删除成功", site.GetPage("/jobs/person/viewmail.aspx?del=" & id))
        ' After deletion the box is empty, which shows the box held one mail.
        Assert.Contains("暂无信件", site.GetPage("/jobs/person/mailbox.aspx"))
    End Sub

    <Fact>
    Public Sub JobSeekerSearchesSavesJobsAndSignsOut()
        Dim owner = OwnerData.Value
        Dim job = Unique("钻工")
        Dim jobId = AddJobAd(owner, job)
        Dim site = New Site()
        SignUpSeeker(site)
        ' A new seeker starts with no saved jobs.
        Assert.Contains("暂无职位", site.GetPage("/jobs/person/favorite.aspx"))
        Dim found = site.GetPage("/jobs/person/liebiao.aspx?key=" & job)
        Assert.Contains("addfavorite.aspx?id=" & jobId, found)
        ' Adding the job returns the favourites page, now carrying a delete link for it.
        Assert.Contains("favorite.aspx?del=" & jobId, site.GetPage("/jobs/person/addfavorite.aspx?id=" & jobId))
        Assert.Contains("暂无职位", site.GetPage("/jobs/person/favorite.aspx?del=" & jobId))
        Assert.Contains("成功退出", site.GetPage("/jobs/person/exit.aspx"))
        ' After signing out, the person pages ask for sign-in again.
        Assert.Contains("请登录到个人求职专栏", site.GetPage("/jobs/person/main.aspx"))
    End Sub

    <Fact>
    Public Sub JobSeekerSendsAnApplicationLetterToTheEmployer()
        Dim owner = OwnerData.Value
        Dim jobId = AddJobAd(owner, Unique("铣工"))
        Dim seeker = New Site()
        ' a name with a quote still finds the seeker's row
        Dim uname = SignUpSeeker(seeker, prefix:="o'neil")
        Dim name = Unique("应聘者")
        FileResume(seeker, name, "铣工")
        ' A signed-in seeker with a résumé sees the application link on the job page.
        Assert.Contains("person/sendmail.aspx?id=" & jobId, seeker.GetPage("/jobs/job.aspx?uid=" & owner & "&id=" & jobId))
        Dim title = Unique("应聘")
        Assert.Contains("求职信发送成功", seeker.Post("/jobs/person/sendmail.aspx?id=" & jobId, "title", title, "mailtext", "五年经验" & title))
        Dim employer = New Site().AsMember(owner)
        ' RowOf picks the employer's applicant row for this letter title; the seeker's name must
        ' be in it.
        Dim row = RowOf(employer.GetPage("/user/User_work_person.aspx"), title)
        Assert.Contains(name, row)
        Dim mail = employer.GetPage("/user/User_work_mail.aspx?id=" & Find(row, "User_work_mail\.aspx\?id=(\d+)"))
        Assert.Contains("五年经验" & title, mail)
        ' WebUtility.HtmlEncode turns the quote into &#39;, so a name like "o'neil…" must appear
        ' as "o&#39;neil…" inside the full-width brackets.
        Assert.Contains("（" & System.Net.WebUtility.HtmlEncode(uname) & "）", mail)
    End Sub

    <Fact>
    Public Sub MemberAddsJobSeekerToTalentFavourites()
        Dim seeker = New Site()
        SignUpSeeker(seeker)
        Dim name = Unique("人才")
        Dim personId = FileResume(seeker, name, "会计")
        ' A freshly registered member is used, so the first add cannot collide with earlier tests.
        Dim member = New Site().AsMember(MemberCentreTests.RegisterMember(New Site()))
        Assert.Contains("[" & name & "]成功添加到人才招聘", member.GetPage("/user/user_person_AddFav.aspx?id=" & personId))
        ' The same person added twice is refused.
        Assert.Contains("请勿重复添加", member.GetPage("/user/user_person_AddFav.aspx?id=" & personId))
        ' An id no person has is reported as an unknown user.
        Assert.Contains("用户不存在", member.GetPage("/user/user_person_AddFav.aspx?id=999999999"))
    End Sub

    <Fact>
    Public Sub SeekerRulesRefuseDuplicatesWrongPasswordsAndVisitors()
        Dim site = New Site()
        Dim uname = SignUpSeeker(site)
        ' Signing up again with a taken uname is refused, whatever the other fields hold.
        Assert.Contains("用户名重复", New Site().Post("/jobs/Member.aspx", "send", "isok", "uname", uname, "pwd", "x", "email", "x@example.com"))
        Assert.Contains("错误的用户名", New Site().Post("/jobs/person/checklogin.aspx", "uname", uname, "pwd", "wrong"))
        Assert.Contains("原密码输入错误", site.Post("/jobs/person/changepwd.aspx", "pwd", "wrong", "newpwd", "x"))
        Assert.Contains("请登录到个人求职专栏", New Site().GetPage("/jobs/person/register.aspx"))
        ' A random GUID key matches no job ad, giving the empty-result text.
        Assert.Contains("没有符合搜索条件的记录", New Site().GetPage("/jobs/search.aspx?stype=company&gzdd=noxz&key=" & Guid.NewGuid().ToString("N")))
    End Sub

    ' ---------- web messenger ----------

    ''' <summary>Signs in through SMS/login.aspx as a browser does (the form posted from the login page).</summary>
    Private Shared Function SmsLogin(ByVal site As Site, ByVal userid As String, ByVal password As String) As String
        ' ReadCode runs on the same site before the post is sent, because arguments are evaluated
        ' first, so the check code comes from this session.
        Return site.PostFrom("/SMS/login.aspx", "send", "login", "Checkcode", ReadCode(site), "Userid", userid, "UserPWD", password, "url", "")
    End Function

    ''' <summary>Two members who have become friends through a request and its acceptance.</summary>
    Private Shared Function MakeFriends(ByVal a As Site, ByVal b As Site) As Tuple(Of String, String)
        ' Each member is registered on its own throwaway Site; a and b are only used for the
        ' messenger sessions.
        Dim idA = MemberCentreTests.RegisterMember(New Site()), idB = MemberCentreTests.RegisterMember(New Site())
        SmsLogin(a, idA, MemberCentreTests.Password)
        SmsLogin(b, idB, MemberCentreTests.Password)
        ' Friendship takes three posts in this order: a's request, b's acceptance with action yes,
        ' then a's confirmation with action ook. Skipping the last leaves a's list without b, as
        ' the next test shows.
        a.Post("/SMS/addfriend.aspx?id=" & idB, "action", "message", "recvnmb", idB, "saytext", "你好" & idA)
        b.Post("/SMS/checkinfo.aspx", "action", "yes", "sendnmb", idB, "recvnmb", idA, "F_friendclass", "1", "saytext", "已通过")
        a.Post("/SMS/checkinfo.aspx", "action", "ook", "sendnmb", idA, "recvnmb", idB, "F_friendclass", "1")
        Return Tuple.Create(idA, idB)
    End Function

    <Fact>
    Public Sub MemberSignsInToTheMessenger()
        Dim id = MemberCentreTests.RegisterMember(New Site())
        Dim site = New Site()
        ' The login page must show the password field before the sign-in.
        Assert.Contains("name=""UserPWD""", site.GetPage("/SMS/login.aspx"))
        Dim main = SmsLogin(site, id, MemberCentreTests.Password)
        Assert.Contains("欢迎您，" & id, main)
        Assert.Contains("list.aspx", main)
    End Sub

    <Fact>
    Public Sub MembersBecomeFriendsAndManageTheList()
        Dim a = New Site(), b = New Site()
        Dim idA = MemberCentreTests.RegisterMember(New Site()), idB = MemberCentreTests.RegisterMember(New Site())
        SmsLogin(a, idA, MemberCentreTests.Password)
        SmsLogin(b, idB, MemberCentreTests.Password)
        ' find=2 searches by member id; the result offers an add-friend link for idB.
        Dim found = a.GetPage("/SMS/fresiult.aspx?find=2&M_userid=" & idB)
        Assert.Contains("addfriend.aspx?id=" & idB, found)
        ' the page links keep the search, and a company name left empty matches no one
        Assert.Contains("fresiult.aspx?find=2&M_userid=" & idB & "&amp;page=1", found)
        Assert.Contains("find=3&M_sex=先生&amp;page=1", a.GetPage("/SMS/fresiult.aspx?find=3&M_sex=先生"))
        ' A search that adds an e-mail filter must not offer the searcher's own add link.
        Assert.DoesNotContain("addfriend.aspx?id=" & idA, a.GetPage("/SMS/fresiult.aspx?find=2&M_userid=" & idB & "&M_email=" & idB & "@example.com"))
        Assert.Contains("验证信息发送成功", a.Post("/SMS/addfriend.aspx?id=" & idB, "action", "message", "recvnmb", idB, "saytext", "你好" & idA))
        ' b's check page shows a's request text in the form "<id> 说：<text>".
        Assert.Contains(idA & " 说：你好" & idA, b.GetPage("/SMS/checkinfo.aspx"))
        Assert.Contains("添加成功", b.Post("/SMS/checkinfo.aspx", "action", "yes", "sendnmb", idB, "recvnmb", idA, "F_friendclass", "1", "saytext", "已通过"))
        Assert.Contains(idA & "</a>", b.GetPage("/SMS/list.aspx"))
        Assert.Contains(idB & " 说：已通过", a.GetPage("/SMS/checkinfo.aspx"))
        a.Post("/SMS/checkinfo.aspx", "action", "ook", "sendnmb", idA, "recvnmb", idB, "F_friendclass", "1")
        ' The heading counts read "(1/1)" once a has confirmed.
        Assert.Contains("我的好友（1/1）", a.GetPage("/SMS/list.aspx"))
        ' cmd=add with ftype=3 moves idB into the blocked list, which is what the heading below
        ' counts.
        Assert.Contains("<td>" & idB & "</td>", a.GetPage("/SMS/adminf.aspx?id=" & idB & "&cmd=add&ftype=3"))
        Assert.Contains("黑名单（1/1）", a.GetPage("/SMS/list.aspx"))
        Assert.DoesNotContain("<td>" & idB & "</td>", a.GetPage("/SMS/adminf.aspx?id=" & idB & "&cmd=del&ftype=3"))
        ' Deleting from that list leaves a with no friends at all, so the count drops to "(0/0)".
        Assert.Contains("我的好友（0/0）", a.GetPage("/SMS/list.aspx"))
    End Sub

    <Fact>
    Public Sub MembersChatAndSeeTheSendersPlace()
        Dim a = New Site(), b = New Site()
        ' The tests start from two confirmed friends, each signed in on its own Site.
        Dim ids = MakeFriends(a, b)
        Dim idA = ids.Item1, idB = ids.Item2
        Dim chat = a.GetPage("/SMS/send.aspx?id=" & idB)
        Assert.Contains("senddate.aspx?qq_id=" & idB, chat)
        ' The read action shows the sender's address; the tests run locally, so it is 127.0.0.1.
        Assert.Contains("127.0.0.1<br>本机地址", b.GetPage("/SMS/senddate.aspx?qq_id=" & idA & "&action=read"))
        Dim text = Unique("消息")
        ' The message goes in the query string through action=post.
        Assert.Contains(text, a.GetPage("/SMS/senddate.aspx?qq_id=" & idB & "&action=post&mesg=" & text))
        Assert.Contains("<font color='black'>" & text, b.GetPage("/SMS/senddate.aspx?qq_id=" & idA & "&action=refresh"))
        ' A second refresh no longer returns the text, so each message is handed out once.
        Assert.DoesNotContain(text, b.GetPage("/SMS/senddate.aspx?qq_id=" & idA & "&action=refresh"))
        ' In the member centre, b's chat log marks the message as read in its row.
        Assert.Contains("<td>是</td>", RowOf(New Site().AsMember(idB).GetPage("/user/User_Friend_chatmsg.aspx"), text))
        Assert.Contains(text, a.GetPage("/SMS/send.aspx?id=" & idB))
        ' An empty mesg is refused.
        Assert.Contains("不能发送空信息", a.GetPage("/SMS/senddate.aspx?qq_id=" & idB & "&action=post&mesg="))
    End Sub

    <Fact>
    Public Sub MemberFindsMembersAndViewsTheirProfile()
        Dim idB = MemberCentreTests.RegisterMember(New Site())
        Dim b = New Site()
        SmsLogin(b, idB, MemberCentreTests.Password)
        Dim a = New Site()
        SmsLogin(a, MemberCentreTests.RegisterMember(New Site()), MemberCentreTests.Password)
        Assert.Contains("name=""cname""", a.GetPage("/SMS/find.aspx"))
        ' The + in the query stands for a space, so cname is "Company <idB>".
        Assert.Contains("userinfo.aspx?id=" & idB, a.GetPage("/SMS/fresiult.aspx?find=2&cname=Company+" & idB))
        Dim online = a.GetPage("/SMS/fresiult.aspx?find=1")
        ' The number of page links found is taken as the last page number; pages 2 up to that
        ' count are appended. With 0 or 1 link, the loop does not run.
        For p = 2 To Regex.Matches(online, "fresiult\.aspx\?find=1&amp;page=").Count
            online &= a.GetPage("/SMS/fresiult.aspx?find=1&page=" & p)
        Next
        Assert.Contains("userinfo.aspx?id=" & idB, online)
        Assert.Contains("Company " & idB, a.GetPage("/SMS/userinfo.aspx?id=" & idB))
        Assert.Contains("send.aspx?id=" & idB, a.GetPage("/SMS/online.aspx?userid=" & idB))
        ' A visitor who is not signed in gets the messenger login prompt; the path is written
        ' "/Sms" here and still works.
        Assert.Contains("登录网上商务通", New Site().GetPage("/Sms/online.aspx?userid=" & idB))
    End Sub

    <Fact>
    Public Sub MessengerPanelsAndOwnProfile()
        Dim id = MemberCentreTests.RegisterMember(New Site())
        Dim site = New Site()
        SmsLogin(site, id, MemberCentreTests.Password)
        Assert.Contains("最近一天新增资讯", site.GetPage("/SMS/news.aspx"))
        Assert.Contains("今日新增商机", site.GetPage("/SMS/info.aspx"))
        Assert.Contains("name=""M_qm""", site.GetPage("/SMS/changeinfo.aspx"))
        Dim sign = Unique("签名")
        ' One post changes the profile fields and the password, checked against oldpwd.
        Assert.Contains("更改资料成功", site.Post("/SMS/chgsave.aspx", "M_name", "赵六", "M_qm", sign, "M_email", id & "@example.com",
                                                  "C_name", "Company " & id, "oldpwd", MemberCentreTests.Password, "pwd", "new4567"))
        Assert.Contains(sign, site.GetPage("/SMS/changeinfo.aspx"))
        ' Signing in from a fresh Site with the new password proves that it was stored.
        Assert.Contains("欢迎您，" & id, SmsLogin(New Site(), id, "new4567"))
    End Sub

    <Fact>
    Public Sub MessengerRefusesWrongSignInsOutsidePostsAndSelfFriendship()
        Dim id = MemberCentreTests.RegisterMember(New Site())
        Assert.Contains("密码不正确", SmsLogin(New Site(), id, "wrong"))
        ' Redirects are turned off so the Location header of the reply can be read.
        Using client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
            ' The form is posted straight to the login page without loading it first, and it
            ' carries B_code false instead of a check code.
            Dim outside = client.PostAsync(b2b.Tests.Site.BaseUrl & "/SMS/login.aspx", New FormUrlEncodedContent(New Dictionary(Of String, String) From {
                {"send", "login"}, {"B_code", "false"}, {"Userid", id}, {"UserPWD", MemberCentreTests.Password}})).Result
            Assert.Contains("/Include/error.aspx?err=", outside.Headers.Location.OriginalString)
        End Using
        ' The error page shows the err text as a list item; the text is passed with a trailing |.
        Assert.Contains("<li>禁止从外部提交数据！</li>", New Site().GetPage("/Include/error.aspx?err=禁止从外部提交数据！|"))
        ' Without a messenger sign-in, the friend list redirects to the lowercase login path.
        Assert.Contains("/sms/login.aspx", New Site().Location("/SMS/list.aspx"))
        ' The session from the member-centre sign-in alone is enough for the next two messenger
        ' pages.
        Dim site = New Site().AsMember(id)
        Assert.Contains("自己不能添加自己", site.GetPage("/SMS/addfriend.aspx?id=" & id))
        ' The change is refused when the old password is wrong, even though the other fields are
        ' filled.
        Assert.Contains("旧密码验证错误", site.Post("/SMS/chgsave.aspx", "oldpwd", "wrong", "pwd", "x", "M_name", "x"))
    End Sub
End Class
