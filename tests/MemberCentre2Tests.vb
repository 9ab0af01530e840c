Imports System.Text.RegularExpressions
Imports Xunit
Imports b2b.Tests.Site

''' <summary>Member centre, part 2: news, expos, notepad, recruiting, own mini-site, ads bought with points,
''' classified ads, favourites, friends and questions.</summary>
Public Class MemberCentre2Tests

    ' ---------- news, expos, notepad ----------

    <Fact>
    Public Sub MemberPublishesCompanyNews()
        ' Each test registers a new member. Tests read the first edit link of a list as the record
        ' they just added, which relies on this fresh account.
        Dim site = NewMember()
        Dim title = Unique("N")
        Assert.Contains("name=""BigClassID""", site.GetPage("/user/User_news_add.aspx"))
        ' The add form is checked for its class field first; the post must then answer with the
        ' news-added text.
        Assert.Contains("新闻添加成功", site.PostFrom("/user/User_news_add.aspx", "Send", "ok", "BigClassID", "0", "SmlClassid", "0",
            "Title", title, "Author", "", "Source", "", "EditAuthor", "", "keyword", "steel", "Rate", "3", "Photo", "", "Biaoticolor", "", "Content", "Opening day"))
        ' The list is searched with K, so the edit link found belongs to this title.
        Dim id = Regex.Match(site.GetPage("/user/User_news_list.aspx?K=" & title), "User_news_edit.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("Opening day", site.GetPage("/user/User_news_edit.aspx?id=" & id))
        ' The edit changes the title and content. The list afterward must show the new title with
        ' the unreviewed status.
        site.PostFrom("/user/User_news_edit.aspx?id=" & id, "Send", "ok", "BigClassID", "0", "SmlClassid", "0", "Title", title & "x",
            "Author", "", "Source", "", "EditAuthor", "", "keyword", "", "Rate", "3", "Photo", "", "Biaoticolor", "", "Content", "Second day")
        Dim list = site.GetPage("/user/User_news_list.aspx")
        Assert.Contains(title & "x", list)
        Assert.Contains("未审核", list)
        ' Deletion is a GET with send=Del and the id. The success text comes back, and neither the
        ' old nor the new title may remain.
        Assert.Contains("记录已成功删除", site.GetPage("/user/User_news_list.aspx?send=Del&Id=" & id))
        Assert.DoesNotContain(title, site.GetPage("/user/User_news_list.aspx"))
    End Sub

    <Fact>
    Public Sub MemberPublishesExpos()
        Dim site = NewMember()
        Dim title = Unique("E")
        ' ExpoFields supplies the whole form. The first edit link of the list is taken as this
        ' expo.
        Assert.Contains("展会添加成功", site.PostFrom("/user/User_expo_add.aspx", ExpoFields(title, "Hall 1")))
        Dim id = Regex.Match(site.GetPage("/user/User_expo_list.aspx"), "User_expo_edit.aspx\?id=(\d+)").Groups(1).Value
        Dim form = site.GetPage("/user/User_expo_edit.aspx?id=" & id)
        Assert.Contains("Hall 1", form)
        ' The three phone parts posted as 86, 10 and 5550000 are expected back joined with
        ' hyphens, as 86-10-5550000.
        Assert.Contains("86-10-5550000", form)
        ' The edit sends the same fields with a new title and address; both must show afterward.
        site.PostFrom("/user/User_expo_edit.aspx?id=" & id, ExpoFields(title & "x", "Hall 2"))
        Assert.Contains(title & "x", site.GetPage("/user/User_expo_list.aspx"))
        Assert.Contains("Hall 2", site.GetPage("/user/User_expo_edit.aspx?id=" & id))
        site.GetPage("/user/User_expo_list.aspx?send=Del&Id=" & id)
        Assert.DoesNotContain(title, site.GetPage("/user/User_expo_list.aspx"))
    End Sub

    <Fact>
    Public Sub MemberKeepsNotepad()
        Dim site = NewMember()
        Dim title = Unique("T")
        ' aa=1 turns on a reminder with a date; the list then shows the yes cell for it.
        Assert.Contains("记录已添加成功", site.PostFrom("/user/User_notepad_list.aspx", "addnotepad", "ok", "title", title,
            "selectclass", "工作", "info", "call the supplier", "aa", "1", "remindtime", "2030-01-01"))
        Dim list = site.GetPage("/user/User_notepad_list.aspx")
        ' The id comes from the detail link whose text starts with the title.
        Dim id = Regex.Match(list, "User_notepad_detail.aspx\?id=(\d+)"">" & title).Groups(1).Value
        Assert.Contains("call the supplier", site.GetPage("/user/User_notepad_detail.aspx?id=" & id))
        Assert.Contains("<td>是</td>", site.GetPage("/user/User_notepad_list.aspx"))
        site.GetPage("/user/User_notepad_list.aspx?send=Del&Id=" & id)
        Assert.DoesNotContain(title, site.GetPage("/user/User_notepad_list.aspx"))
    End Sub

    ' ---------- recruiting ----------

    <Fact>
    Public Sub MemberPostsEditsAndDeletesJobAds()
        Dim site = NewMember()
        Dim job = Unique("J")
        ' PostJob posts the whole ad form; the edit below uses the same helper on the edit page.
        Assert.Contains("招聘信息发布成功", PostJob(site, "/user/User_work_add.aspx", job, "weld pipes"))
        Dim id = Regex.Match(site.GetPage("/user/User_work_list.aspx"), "User_work_edit.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("weld pipes", site.GetPage("/user/User_work_edit.aspx?id=" & id))
        PostJob(site, "/user/User_work_edit.aspx?id=" & id, job & "x", "fit pipes")
        Assert.Contains(job & "x", site.GetPage("/user/User_work_list.aspx"))
        site.GetPage("/user/User_work_list.aspx?send=Del&Id=" & id)
        Assert.DoesNotContain(job, site.GetPage("/user/User_work_list.aspx"))
    End Sub

    <Fact>
    Public Sub EmployerFindsSavesAndMessagesJobSeeker()
        Dim site = NewMember()
        ' A job ad is posted first because sending an interview notice needs one, as the next test
        ' shows.
        PostJob(site, "/user/User_work_add.aspx", Unique("J"), "text")
        Dim seeker = New Site()
        Dim name = Unique("Seeker")
        ' The seeker runs on a separate Site from the employer.
        Dim uname = NewJobSeeker(seeker, name)
        Dim search = site.GetPage("/user/User_work_search.aspx?key=" & name)
        ' NewJobSeeker stores name as the seeker's name. The view link followed by that name in
        ' the search gives the seeker's id.
        Dim pid = Regex.Match(search, "user_person_view.aspx\?id=(\d+)"">" & name).Groups(1).Value
        ' An empty group here means the search did not list the seeker.
        Assert.NotEqual("", pid)
        Dim cv = site.GetPage("/user/user_person_view.aspx?id=" & pid)
        ' The CV shows the work history posted in the second résumé step.
        Assert.Contains("5 years welding", cv)
        ' 发面试通知 in the search and in the talent pool opens the CV, whose form posts the notice
        Assert.Contains("user_person_view.aspx?id=" & pid & """>发面试通知", search)
        ' Adding the seeker to the talent pool twice is refused the second time with the
        ' do-not-repeat text.
        Assert.Contains("成功添加到人才招聘", site.GetPage("/user/user_person_AddFav.aspx?id=" & pid))
        Assert.Contains("请勿重复添加", site.GetPage("/user/user_person_AddFav.aspx?id=" & pid))
        ' The seeker's row in the favourites must link to the CV page for the interview notice, as
        ' the search does.
        Assert.Contains("user_person_view.aspx?id=" & pid & """>发面试通知", RowOf(site.GetPage("/user/User_work_favorite.aspx"), name))
        ' The notice form's action is read from the CV and posted under /user/. The seeker's
        ' mailbox must then hold the notice's title.
        Assert.Contains("信息发送成功", site.PostFrom("/user/" & Find(cv, "action=""(user_person_sendmail.aspx\?id=\d+)"""), "title", "Interview", "mailtext", "Come on Monday"))
        Assert.Contains("Interview", seeker.GetPage("/Jobs/person/mailbox.aspx"))
        ' Removal from the favourites uses the seeker's id, not a separate favourite id.
        site.GetPage("/user/User_work_favorite.aspx?action=del&id=" & pid)
        Assert.DoesNotContain(name, site.GetPage("/user/User_work_favorite.aspx"))
    End Sub

    <Fact>
    Public Sub MemberWithoutJobAdsIsAskedToPostOne()
        Dim site = NewMember()
        Dim seeker = New Site()
        Dim name = Unique("Seeker")
        NewJobSeeker(seeker, name)
        Dim pid = Regex.Match(site.GetPage("/user/User_work_search.aspx?key=" & name), "user_person_view.aspx\?id=(\d+)").Groups(1).Value
        ' The notice is posted straight to the send page by a member with no job ad. It is refused
        ' with the prompt to post one, and no success text appears.
        Dim html = site.PostFrom("/user/user_person_sendmail.aspx?id=" & pid, "title", "t", "mailtext", "m")
        Assert.Contains("请先发布招聘信息", html)
        Assert.DoesNotContain("信息发送成功", html)
    End Sub

    <Fact>
    Public Sub DeletedJobSeekersLeaveTheTalentFavourites()
        Dim site = NewMember()
        Dim seeker = New Site()
        Dim name = Unique("Seeker")
        NewJobSeeker(seeker, name)
        Dim other = Unique("Seeker")
        ' The second seeker's user name is kept because the admin deletes by user name.
        Dim otherUname = NewJobSeeker(New Site(), other)
        Dim ids As New List(Of String)
        ' Both seekers are added to the employer's talent pool, and their ids are kept in the same
        ' order.
        For Each n In {name, other}
            ids.Add(Regex.Match(site.GetPage("/user/User_work_search.aspx?key=" & n), "user_person_view.aspx\?id=(\d+)").Groups(1).Value)
            site.GetPage("/user/user_person_AddFav.aspx?id=" & ids.Last())
        Next
        ' The first seeker must be listed before any deletion, so its later absence shows the
        ' removal.
        Assert.Contains("?id=" & ids(0) & """", site.GetPage("/user/User_work_favorite.aspx"))
        ' The first seeker deletes their own account and the admin deletes the second. Both must
        ' then drop out of the favourites.
        Assert.Contains("用户注销成功", seeker.PostFrom("/Jobs/person/modify.aspx?del=true"))
        Call New Site().AsAdmin().GetPage("/Admin/Job_person_list.aspx?del=" & otherUname)
        Dim favourites = site.GetPage("/user/User_work_favorite.aspx")
        Assert.DoesNotContain("?id=" & ids(0) & """", favourites)
        Assert.DoesNotContain("?id=" & ids(1) & """", favourites)
    End Sub

    <Fact>
    Public Sub ApplicationsInboxShowsNoOtherMembersMail()
        Dim site = NewMember()
        ' The applications inbox opens with its applicant header for a new member.
        Assert.Contains("<th>应聘人</th>", site.GetPage("/user/User_work_person.aspx"))
        ' A member who received no mail asks for mail id 1; the page must answer not found instead
        ' of showing it.
        Assert.Contains("找不到该信件", site.GetPage("/user/User_work_mail.aspx?id=1"))
    End Sub

    ' ---------- own mini-site ----------

    <Fact>
    Public Sub PaidMemberBuildsMiniSite()
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        ' The level is set to 6 before the member logs in, as PaidMember also does.
        SetLevel(id, 6)
        site.AsMember(id)
        Dim title = Unique("Site")
        ' send=isok saves the mini-site's title, keywords and colour; the form is then read back
        ' for the title.
        Assert.Contains("网站信息配置成功", site.PostFrom("/user/user_website_config.aspx", "send", "isok", "C_webtitle", title,
            "C_webkeyword", "steel", "C_webdescription", "pipes", "C_fm", "", "SMT_midi", "", "SMT_color", "#ffffff"))
        Assert.Contains("value=""" & title & """", site.GetPage("/user/user_website_config.aspx"))
        ' The style page must offer template page1, which is then chosen.
        Assert.Contains("name=""mb"" value=""page1""", site.GetPage("/user/user_website_style.aspx"))
        Assert.Contains("网站模板修改成功", site.PostFrom("/user/user_website_style.aspx", "send", "isok", "mb", "page1"))
        Dim section = Unique("About")
        ' The class form has ten name fields, 01 to 10. Only 01 carries a section name; 02 to 10
        ' and the three IYN fields are posted empty.
        Dim classes As New List(Of String) From {"send", "isok", "Iyn_name01", section}
        For Each n In {"02", "03", "04", "05", "06", "07", "08", "09", "10"}
            classes.AddRange({"Iyn_name" & n, ""})
        Next
        classes.AddRange({"IYN_bbs", "", "IYN_shopname", "", "IYN_c2c", ""})
        ' The answer shows the saved form with the section name as a value.
        Assert.Contains("value=""" & section & """", site.PostFrom("/user/user_website_class.aspx", classes.ToArray()))
        ' Opening the generation page reports the index path, /Member/ plus the member id.
        Dim done = site.GetPage("/user/User_company_html.aspx")
        Assert.Contains("/Member/" & id & "/index.html", done)
        ' The generated index is read by a visitor Site with no login and must carry both the
        ' title and the section.
        Dim index = New Site().GetPage("/Member/" & id & "/index.html")
        Assert.Contains(title, index)
        Assert.Contains(section, index)
        ' a link to the folder without its slash is redirected to it on the site's port
        Assert.Contains(title, New Site().GetPage("/Member/" & id))
    End Sub

    <Fact>
    Public Sub FreeMemberCannotUseMiniSitePages()
        Dim site = NewMember()
        ' Each of these five pages answers a free member with the level-refused text.
        For Each page In {"user_website_config.aspx", "user_website_class.aspx", "User_website_addlink.aspx", "user_website_link.aspx", "User_company_htmlok.aspx"}
            Assert.Contains("您的会员级别不能使用此功能", site.GetPage("/user/" & page))
        Next
        ' The honours list still opens, but its add form lacks the name field and a post does not
        ' publish.
        Assert.Contains("荣誉证书", site.GetPage("/user/user_honor_list.aspx"))
        Assert.DoesNotContain("name=""h_name""", site.GetPage("/user/user_honor_add.aspx"))
        Assert.DoesNotContain("证书已成功发布", site.PostFrom("/user/user_honor_add.aspx", "send", "isok", "h_name", Unique("ISO"), "h_setup", "BV",
            "h_starttime", "2024-01-01", "h_endtime", "2027-01-01", "h_Pic", ""))
    End Sub

    <Fact>
    Public Sub PaidMemberManagesMiniSiteFriendLinks()
        Dim site = PaidMember()
        Dim title = Unique("Partner")
        ' send=isok adds the link; its id comes from the first edit link of the list.
        Assert.Contains("友情链接添加成功", site.PostFrom("/user/User_website_addlink.aspx", "send", "isok", "L_title", title,
            "L_type", "0", "L_logo", "", "L_comment", "http://partner.example", "L_unit", "1"))
        Dim id = Regex.Match(site.GetPage("/user/user_website_link.aspx"), "user_website_editlink.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("http://partner.example", site.GetPage("/user/user_website_editlink.aspx?id=" & id))
        ' The edit repeats the id as a field besides the query; the list then shows the new title.
        Assert.Contains("修改已成功", site.PostFrom("/user/user_website_editlink.aspx?id=" & id, "send", "isok", "id", id, "L_title", title & "x",
            "L_type", "0", "L_logo", "", "L_comment", "http://partner.example", "L_unit", "1"))
        Assert.Contains(title & "x", site.GetPage("/user/user_website_link.aspx"))
        ' Deletion answers with the list, which must no longer hold the title.
        Assert.DoesNotContain(title, site.GetPage("/user/user_website_link.aspx?action=del&id=" & id))
    End Sub

    <Fact>
    Public Sub PaidMemberManagesCertificates()
        Dim site = PaidMember()
        Dim name = Unique("ISO")
        ' Certificates follow the same pattern; the edit changes the name and issuer, and the list
        ' must show the new issuer.
        Assert.Contains("证书已成功发布", site.PostFrom("/user/user_honor_add.aspx", "send", "isok", "h_name", name, "h_setup", "BV",
            "h_starttime", "2024-01-01", "h_endtime", "2027-01-01", "h_Pic", ""))
        Dim id = Regex.Match(site.GetPage("/user/user_honor_list.aspx"), "user_honor_edit.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains(name, site.GetPage("/user/user_honor_edit.aspx?id=" & id))
        Assert.Contains("证书修改已成功", site.PostFrom("/user/user_honor_edit.aspx?id=" & id, "send", "isok", "id", id, "h_name", name & "x",
            "h_setup", "TUV", "h_starttime", "2024-01-01", "h_endtime", "2027-01-01", "h_Pic", ""))
        Assert.Contains("TUV", site.GetPage("/user/user_honor_list.aspx"))
        Assert.DoesNotContain(name, site.GetPage("/user/user_honor_list.aspx?action=del&id=" & id))
    End Sub

    ' ---------- ads and promotions bought with points ----------

    <Fact>
    Public Sub MemberBuysPictureAdWithPoints()
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        site.AsMember(id)
        Dim slot = Unique("Slot")
        ' The slot costs 30 points. With 50 credited, the balance after buying is 50 - 30 = 20,
        ' which the left menu must show.
        Dim sortid = AddAdSlot(site, slot, 30)
        AddPoints(id, 50)
        Dim form = site.GetPage("/user/user_adv_sendphoto.aspx?sortid=" & sortid)
        ' typeid is read from the form as it stands and may be empty, since the pattern allows no
        ' digits.
        Dim typeid = Regex.Match(form, "name=""typeid"" value=""(\d*)""").Groups(1).Value
        Assert.Contains("广告投放成功", site.PostFrom("/user/user_adv_sendphoto.aspx?action=add", "sortid", sortid, "typeid", typeid,
            "A_jifen", "0", "A_rebate", "0", "A_starttime", "2030-01-01", "A_endtime", "2030-02-01", "A_webname", "Us",
            "A_website", "http://us.example", "A_pic", "ad.png", "A_explain", ""))
        Assert.Contains("积分：20", site.GetPage("/user/User_system_Left.aspx"))
        Dim list = site.GetPage("/user/user_adv_list.aspx")
        Assert.Contains(slot, list)
        ' The list's delete link holds &amp; in its markup, so the pattern includes it; the
        ' request below uses a plain &.
        Dim ad = Regex.Match(list, "action=dell&amp;id=(\d+)").Groups(1).Value
        Assert.DoesNotContain(slot, site.GetPage("/user/user_adv_list.aspx?action=dell&id=" & ad))
    End Sub

    <Fact>
    Public Sub MemberBuysKeywordAdOnce()
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        site.AsMember(id)
        ' 10 points are credited and the keyword ad posts 4, leaving 6. The second try on the same
        ' keyword is refused and the balance is still 6, so the refusal charges nothing.
        AddPoints(id, 10)
        Dim keyword = Unique("kw")
        Assert.Contains("name=""SmallClassId""", site.GetPage("/user/user_adv_sendsort.aspx"))
        Assert.Contains("广告投放成功", BuyKeyword(site, keyword, "4"))
        Assert.Contains("此关键词已经被注册", BuyKeyword(site, keyword, "4"))
        Dim list = site.GetPage("/user/user_adv_list.aspx")
        Assert.Contains(keyword, list)
        Assert.Contains("积分：6", site.GetPage("/user/User_system_Left.aspx"))
        ' Keyword ads are deleted with delll, picture ads with dell.
        Dim ad = Regex.Match(list, "action=delll&amp;id=(\d+)").Groups(1).Value
        Assert.DoesNotContain(keyword, site.GetPage("/user/user_adv_list.aspx?action=delll&id=" & ad))
    End Sub

    <Fact>
    Public Sub AdsCostingMorePointsThanHeldAreRefused()
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        site.AsMember(id)
        ' With 5 points, a keyword ad at 6 and a picture ad in a 30-point slot are both refused,
        ' and the list gains no delete link.
        AddPoints(id, 5)
        Assert.Contains("积分不够", BuyKeyword(site, Unique("kw"), "6"))
        Dim sortid = AddAdSlot(site, Unique("Slot"), 30)
        Assert.Contains("积分不够", site.PostFrom("/user/user_adv_sendphoto.aspx?action=add", "sortid", sortid, "typeid", "0", "A_jifen", "3", "A_rebate", "1"))
        Assert.DoesNotContain("<td><a href=""user_adv_list.aspx?action=del", site.GetPage("/user/user_adv_list.aspx"))
    End Sub

    <Fact>
    Public Sub MemberPromotesOwnInfoProductAndCompany()
        Dim site = PaidMember()
        Dim title = Unique("L")
        ' A supply lead is posted first; its id comes from the edit link followed by the title.
        site.PostFrom("/user/user_info_add.aspx", "send", "isok", "company", "Co", "I_Type", "1", "I_title", title, "s1", "1", "s2", "1",
            "I_Keyword", "steel", "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30", "I_specification", "", "I_CountNumber", "",
            "I_packageexplain", "", "I_Pic", "", "I_smallPic", "", "I_explain", "details")
        Dim info = Regex.Match(site.GetPage("/user/User_info_list.aspx"), "user_info_Edit.aspx\?Id=(\d+)&amp;page=[^""]*"">" & title).Groups(1).Value
        ' I_unit 9 gets the choose-an-ad-type text, while 2 with an end date is accepted.
        Assert.Contains("请选择广告类型", site.PostFrom("/user/user_adv_sendinfo.aspx?action=add", "infoid", info, "I_unit", "9"))
        Assert.Contains("提交成功", site.PostFrom("/user/user_adv_sendinfo.aspx?action=add", "infoid", info, "I_unit", "2", "I_dqtime", "2030-01-01"))
        Dim name = Unique("P")
        ' A product is added through the edit page with an empty Id.
        site.PostFrom("/user/User_products_edit.aspx?Id=", "send", "isok", "ID", "", "page", "", "P_M_Habitus", "6", "StrM_email", "",
            "P_name", name, "P_pattern", "X1", "P_from", "CN", "s1", "1", "s2", "1", "P_MyClassID", "0", "P_Keyword", name, "P_KeywordB", "",
            "P_KeywordC", "", "P_price", "10", "P_danwei", "pcs", "P_type", "0", "Isprice", "0", "P_Pic", "", "P_smallPic", "", "P_Explain", "nice")
        ' The product's id is read from the promotion page's options. After promoting, its option
        ' is gone.
        Dim product = Regex.Match(site.GetPage("/user/user_adv_sendproduct.aspx"), "<option value=""(\d+)"">" & name & "<").Groups(1).Value
        Assert.Contains("提交成功", site.PostFrom("/user/user_adv_sendproduct.aspx?action=add", "productsid", product, "p_unitb", "1", "p_dqtime", "2030-01-01"))
        Assert.DoesNotContain(">" & name & "<", site.GetPage("/user/user_adv_sendproduct.aspx"))
        ' The member's own company id comes from the companyid field of the page.
        Dim company = Regex.Match(site.GetPage("/user/user_adv_sendcompany.aspx"), "name=""companyid"" value=""(\d+)""").Groups(1).Value
        Assert.Contains("提交成功", site.PostFrom("/user/user_adv_sendcompany.aspx?action=add", "companyid", company, "c_unit", "1", "C_dqtime", "2030-01-01"))
        ' Another paid member posting this company id gets the company-not-found text, as does id
        ' 0 below.
        Assert.Contains("该企业找不到", PaidMember().PostFrom("/user/user_adv_sendcompany.aspx?action=add", "companyid", company, "c_unit", "1"))
        Assert.Contains("该企业找不到", site.PostFrom("/user/user_adv_sendcompany.aspx?action=add", "companyid", "0", "c_unit", "1"))
    End Sub

    ' ---------- classified ads ----------

    <Fact>
    Public Sub MemberPostsEditsAndDeletesClassifiedAd()
        Dim site = NewMember()
        Dim title = Unique("C")
        ' PostClassad fills the form with fixed text, which the edit form must show.
        Assert.Contains("分类信息已成功发布", PostClassad(site, "/user/User_classad_add.aspx", title))
        Dim list = site.GetPage("/user/User_classad_list.aspx")
        Assert.Contains(title, list)
        Dim id = Regex.Match(list, "user_classad_edit.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("bike for sale", site.GetPage("/user/user_classad_edit.aspx?id=" & id))
        ' The edit uses the same helper with a new title and answers with the modified text.
        Assert.Contains("已修改发布", PostClassad(site, "/user/user_classad_edit.aspx?id=" & id, title & "x"))
        Assert.Contains(title & "x", site.GetPage("/user/User_classad_list.aspx"))
        site.GetPage("/user/User_classad_list.aspx?send=Del&Id=" & id)
        Assert.DoesNotContain(title, site.GetPage("/user/User_classad_list.aspx"))
    End Sub

    <Fact>
    Public Sub ClassifiedAdNeedsTitleAndText()
        Dim site = NewMember()
        ' An empty title and text get the fill-in-carefully text, and no ad reaches the list.
        Assert.Contains("请认真填写", site.PostFrom("/user/User_classad_add.aspx", "send", "add", "dtitle", "", "dlei", "General", "dtext", ""))
        Assert.DoesNotContain("user_classad_edit.aspx?id=", site.GetPage("/user/User_classad_list.aspx"))
    End Sub

    <Fact>
    Public Sub ClassifiedAdQuotaFollowsMembershipLevel()
        Dim site = NewMember()
        ' After five ads, the add page reports the quota reached for this member's level.
        For i = 1 To 5
            PostClassad(site, "/user/User_classad_add.aspx", Unique("Q"))
        Next
        Assert.Contains("分类广告已达到", site.GetPage("/user/User_classad_add.aspx"))
    End Sub

    ' ---------- favourites, friends, questions ----------

    <Fact>
    Public Sub MemberBookmarksInfosAndWebsites()
        Dim seller = NewMember()
        Dim title = Unique("L")
        ' The seller posts a lead so that another member can bookmark it.
        seller.PostFrom("/user/user_info_add.aspx", "send", "isok", "company", "Co", "I_Type", "1", "I_title", title, "s1", "1", "s2", "1",
            "I_Keyword", "steel", "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30", "I_specification", "", "I_CountNumber", "",
            "I_packageexplain", "", "I_Pic", "", "I_smallPic", "", "I_explain", "details")
        Dim info = Regex.Match(seller.GetPage("/user/User_info_list.aspx"), "user_info_Edit.aspx\?Id=(\d+)&amp;page=[^""]*"">" & title).Groups(1).Value
        Dim site = NewMember()
        ' the detail pages of a lead and of a showroom product link their 加入收藏
        Assert.Contains("商机收藏成功", site.GetPage("/user/" & Find(site.GetPage("/Info/detail.aspx?id=" & info), "\.\./user/([^""]+)"">加入收藏").Replace("&amp;", "&")))
        Dim product = MemberCentreTests.AddProduct(seller, title & "p", "0")
        ' The same is done for a product added through MemberCentreTests.AddProduct. Product
        ' bookmarks list under f_type=2 and leads under f_type=1.
        Assert.Contains("产品收藏成功", site.GetPage("/user/" & Find(site.GetPage("/Products/detail.aspx?id=" & product), "\.\./user/([^""]+)"">加入收藏").Replace("&amp;", "&")))
        Assert.Contains(title & "p", site.GetPage("/user/user_favorite_info.aspx?f_type=2"))
        Dim list = site.GetPage("/user/user_favorite_info.aspx?f_type=1")
        Assert.Contains(title, list)
        ' The favourite's own id, taken from its delete link, removes it.
        Dim fav = Regex.Match(list, "send=Del&amp;Id=(\d+)").Groups(1).Value
        Assert.DoesNotContain(title, site.GetPage("/user/user_favorite_info.aspx?f_type=1&send=Del&Id=" & fav))
        Dim name = Unique("W")
        ' w_userid is read from the page's field and posted back; the answer is the list with the
        ' new site.
        Dim sites = site.PostFrom("/user/User_favorite_website.aspx", "addnotepad", "ok", "w_userid", Regex.Match(site.GetPage("/user/User_favorite_website.aspx"), "name=""w_userid"" value=""([^""]+)""").Groups(1).Value,
            "w_name", name, "w_url", "http://w.example", "w_sm", "supplier")
        Assert.Contains(name, sites)
        Dim id = Regex.Match(sites, "user_favorite_editwebsite.aspx\?id=(\d+)").Groups(1).Value
        Dim form = site.GetPage("/user/user_favorite_editwebsite.aspx?id=" & id)
        Assert.Contains("http://w.example", form)
        ' The edit posts the record id as strid, with the w_userid read from the edit form.
        Assert.Contains("记录已修改成功", site.PostFrom("/user/user_favorite_editwebsite.aspx", "addnotepad", "ok", "strid", id,
            "w_userid", Regex.Match(form, "name=""w_userid"" value=""([^""]+)""").Groups(1).Value, "w_name", name & "x", "w_url", "http://w.example", "w_sm", ""))
        ' another member cannot open or overwrite it
        Dim other = NewMember()
        ' Another member's edit form must not show this URL, and that member's post with this
        ' strid must leave the renamed entry as it was.
        Assert.DoesNotContain("http://w.example", other.GetPage("/user/user_favorite_editwebsite.aspx?id=" & id))
        Call other.PostFrom("/user/user_favorite_editwebsite.aspx", "addnotepad", "ok", "strid", id, "w_name", "taken", "w_url", "http://x.example", "w_sm", "")
        Assert.Contains(name & "x", site.GetPage("/user/User_favorite_website.aspx"))
        ' Deleting the bookmark answers with the list, which must no longer hold the name.
        Assert.DoesNotContain(name, site.GetPage("/user/User_favorite_website.aspx?send=Del&Id=" & id))
    End Sub

    <Fact>
    Public Sub MembersBecomeFriendsAfterARequest()
        Dim asker = New Site()
        Dim askerId = MemberCentreTests.RegisterMember(asker)
        asker.AsMember(askerId)
        Dim mate = New Site()
        Dim mateId = MemberCentreTests.RegisterMember(mate)
        mate.AsMember(mateId)
        Dim text = Unique("hello")
        ' The request goes by the mate's user id; both members then see its text in their
        ' messages.
        Assert.Contains("验证信息发送成功", asker.PostFrom("/user/user_Friend_add.aspx", "send", "isok", "F_Userid", mateId, "saytext", text))
        Assert.Contains(text, asker.GetPage("/user/User_Friend_chatmsg.aspx"))
        Assert.Contains(text, mate.GetPage("/user/User_Friend_chatmsg.aspx"))
        ' The mate accepts through the SMS check page with action=yes, naming sender and receiver.
        mate.PostFrom("/SMS/checkinfo.aspx", "sendnmb", mateId, "recvnmb", askerId, "eixttext", "", "F_friendclass", "1", "saytext", "ok", "action", "yes")
        Dim list = mate.GetPage("/user/User_Friend_List.aspx")
        Assert.Contains(askerId, list)
        ' The list's ID checkbox value is posted with Strsend=isok to delete the friend; the
        ' answer must no longer hold the asker.
        Dim id = Regex.Match(list, "name=""ID"" value=""(\d+)""").Groups(1).Value
        Assert.DoesNotContain(askerId, mate.PostFrom("/user/User_Friend_List.aspx", "Strsend", "isok", "ID", id))
    End Sub

    <Fact>
    Public Sub FriendRequestsToSelfOrUnknownMembersAreRefused()
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        site.AsMember(id)
        ' Adding oneself, adding an unknown id and deleting with no ID checked each get their own
        ' refusal text.
        Assert.Contains("不能添加自已", site.PostFrom("/user/user_Friend_add.aspx", "send", "isok", "F_Userid", id, "saytext", "x"))
        Assert.Contains("好友不存在", site.PostFrom("/user/user_Friend_add.aspx", "send", "isok", "F_Userid", Unique("nobody"), "saytext", "x"))
        Assert.Contains("未选中任何商友", site.PostFrom("/user/User_Friend_List.aspx", "Strsend", "isok"))
    End Sub

    <Fact>
    Public Sub MemberKeepsAddressBook()
        Dim site = NewMember()
        Dim name = Unique("Li")
        ' The add answers with the address list, where the edit link followed by the name gives
        ' the id.
        Dim list = site.PostFrom("/user/user_Friend_address.aspx", AddressFields(name, "LiCo"))
        Assert.Contains(name, list)
        Dim id = Regex.Match(list, "user_Friend_editaddress.aspx\?Id=(\d+)"">" & name).Groups(1).Value
        Assert.Contains("LiCo", site.GetPage("/user/user_Friend_editaddress.aspx?Id=" & id))
        Assert.Contains("记录已修改成功", site.PostFrom("/user/user_Friend_editaddress.aspx?Id=" & id, AddressFields(name, "WuCo")))
        Assert.Contains("WuCo", site.GetPage("/user/user_Friend_address.aspx"))
        ' Deletion is done on the edit page with send=Del.
        Assert.Contains("记录已成功删除", site.GetPage("/user/user_Friend_editaddress.aspx?Id=" & id & "&send=Del"))
        Assert.DoesNotContain(name, site.GetPage("/user/user_Friend_address.aspx"))
    End Sub

    <Fact>
    Public Sub MemberAsksQuestionAndReadsTheAnswer()
        Dim site = NewMember()
        Dim title = Unique("Q")
        Assert.Contains("添加成功", site.PostFrom("/user/user_question_add.aspx", "addnotepad", "ok", "title", title, "name", "Tester",
            "sender_email", "t@example.com", "tel", "1", "comment", "How do I upgrade?"))
        ' A new question is not in the public list until the admin answers it.
        Assert.DoesNotContain(title, site.GetPage("/user/user_question_all.aspx"))
        Dim id = Regex.Match(site.GetPage("/user/user_question_list.aspx"), "user_question_edit.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("How do I upgrade?", site.GetPage("/user/user_question_edit.aspx?id=" & id))
        Assert.Contains("问答修改成功", site.PostFrom("/user/user_question_edit.aspx?id=" & id, "addnotepad", "ok", "strid", id, "title", title & "x",
            "name", "Tester", "sender_email", "t@example.com", "tel", "1", "comment", "How do I upgrade now?"))
        Dim answer = Unique("Apply")
        ' The admin answers with pass=1; the public list then shows the edited title and the
        ' answer.
        Call New Site().AsAdmin().PostFrom("/Admin/Admin_questionedit.aspx?id=" & id & "&act=save", "title", title & "x", "comment", "How do I upgrade now?", "pass", "1", "recontent", answer)
        Dim all = site.GetPage("/user/user_question_all.aspx")
        Assert.Contains(title & "x", all)
        Assert.Contains(answer, all)
        ' The member deletes the question from their own list.
        Assert.Contains("记录删除成功", site.GetPage("/user/user_question_list.aspx?action=del&Id=" & id))
        Assert.DoesNotContain(title, site.GetPage("/user/user_question_list.aspx"))
    End Sub

    ' ---------- helpers ----------

    Private Shared Function NewMember() As Site
        Dim site = New Site()
        ' Registers on the given Site and logs that same Site in as the new member.
        Return site.AsMember(MemberCentreTests.RegisterMember(site))
    End Function

    Private Shared Function PaidMember() As Site
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        ' Same as NewMember, but the level is set to 6 before logging in, which the mini-site
        ' pages need.
        SetLevel(id, 6)
        Return site.AsMember(id)
    End Function

    ''' <summary>The administrator credits a member's points (Admin/Member_jifeng.aspx).</summary>
    Private Shared Sub AddPoints(ByVal userid As String, ByVal points As Integer)
        ' A separate admin Site credits the points, and the test stops here unless the
        ' credit-success text comes back.
        Assert.Contains("充点成功", New Site().AsAdmin().PostFrom("/Admin/Member_jifeng.aspx", "strsend", "isok", "D_userid", userid, "D_num", CStr(points)))
    End Sub

    ''' <summary>The administrator adds a picture-ad slot (Admin/Admin_adv_siteadd.aspx) of the first ad type; its id as the member's slot list links it.</summary>
    Private Shared Function AddAdSlot(ByVal member As Site, ByVal name As String, ByVal points As Integer) As String
        Dim admin = New Site().AsAdmin()
        ' The slot takes the first ad type the admin form offers.
        Dim typeid = Regex.Match(admin.GetPage("/Admin/Admin_adv_siteadd.aspx"), "<option value=""(\d+)""").Groups(1).Value
        Assert.Contains("添加成功", admin.PostFrom("/Admin/Admin_adv_siteadd.aspx?action=add", "typeid", typeid, "S_sortname", name,
            "S_jifeng", CStr(points), "S_rebate", "1", "S_w", "468", "S_H", "60", "S_num", "1", "S_remark", ""))
        ' The slot's id is read from the member's slot list, in the row whose name cell is
        ' followed by its point cost. An unmatched pattern gives an empty string.
        Return Regex.Match(member.GetPage("/user/user_adv_site.aspx"), name & "</td><td>" & points & "</td>\s*<td><a href=""user_adv_sendphoto.aspx\?sortid=(\d+)").Groups(1).Value
    End Function

    ''' <summary>Signs a job seeker up on the jobs channel and fills in the three résumé steps; returns the seeker's user name.</summary>
    Private Shared Function NewJobSeeker(ByVal seeker As Site, ByVal name As String) As String
        ' Each seeker gets its own user name; the given name goes into the résumé steps.
        Dim uname = Unique("js")
        seeker.PostFrom("/Jobs/Member.aspx", "send", "isok", "uname", uname, "pwd", "pw123456", "email", uname & "@example.com")
        ' Signs in after signing up, then posts the three résumé steps in order. The search and CV
        ' checks read the name and the work history from them.
        seeker.PostFrom("/Jobs/person/checklogin.aspx", "uname", uname, "pwd", "pw123456")
        seeker.PostFrom("/Jobs/person/register.aspx", "bday", "1990-01-01", "iname", name, "sex", "男", "edu", "本科", "school", "PKU", "zye", "Mechanics", "nianling", "30")
        seeker.PostFrom("/Jobs/person/register2.aspx", "gzjl", "5 years welding", "mubiao", "lead")
        seeker.PostFrom("/Jobs/person/register3.aspx", "cname", name, "job", "Welder", "jobs", "Fitter", "gzdd", "Beijing", "email", uname & "@example.com", "phone", "1")
        Return uname
    End Function

    Private Shared Function ExpoFields(ByVal title As String, ByVal address As String) As String()
        ' Phone parts, dates and the other fields are fixed; only the title and address vary.
        Return {"Send", "ok", "BigClassID", "0", "SmlClassid", "0", "Title", title, "Biaoticolor", "", "Author", "", "Source", "", "EditAuthor", "",
            "keyword", "", "address", address, "Begintime", "2030-05-01", "endtime", "2030-05-05", "front", "Chamber", "undertake", "Expo Co",
            "linkman", "Wang", "linktel1", "86", "linktel2", "10", "linktel3", "5550000", "linktel4", "", "linkaddress", "Road 1",
            "linkmail", "expo@example.com", "linkcode", "100000", "linkmobile", "139", "Rate", "3", "Photo", "", "Content", "Trade fair"}
    End Function

    Private Shared Function PostJob(ByVal site As Site, ByVal path As String, ByVal job As String, ByVal text As String) As String
        ' Every field but the job title and text is fixed, so add and edit post the same form.
        Return site.PostFrom(path, "send", "add", "job", job, "zpnum", "2", "jobtypes", "全职", "sexs", "不限", "nianlings", "20-40", "edus", "大专",
            "zyes", "", "marrys", "", "moneys", "5000", "languages", "", "computers", "", "pthuas", "", "hkas", "", "hkbs", "", "shisus", "",
            "youxiaos", "30", "city", "Beijing", "country1", "", "zptext", text)
    End Function

    Private Shared Function BuyKeyword(ByVal site As Site, ByVal keyword As String, ByVal points As String) As String
        ' points is posted as jifeng, the amount charged; for example, 4 out of 10 leaves 6.
        Return site.PostFrom("/user/user_adv_sendkeyword.aspx?action=add", "SmallClassId", keyword, "menuid", "1", "typeid", "1",
            "jifeng", points, "datatimed", "30", "pic", "", "weburl", "http://us.example", "remark", "")
    End Function

    Private Shared Function PostClassad(ByVal site As Site, ByVal path As String, ByVal title As String) As String
        ' dtext is fixed so the edit form check can find it.
        Return site.PostFrom(path, "send", "add", "dlei", "General", "dtitle", title, "dcolor", "#000000", "dbgcolor1", "#FFFFFF", "dcu", "0",
            "dispic", "no", "dpic", "http://", "dtext", "bike for sale", "dusername", "Tester", "dtel", "139", "dcardid", "", "dstop", "30")
    End Function

    Private Shared Function AddressFields(ByVal name As String, ByVal company As String) As String()
        ' Only the name and company vary between add and edit.
        Return {"addnotepad", "ok", "friendname", name, "sex", "男", "company", company, "comaddre", "", "address", "", "Tel", "010-1",
            "Fax", "", "mobile", "139", "Email", "li@example.com", "qq", "", "website", "", "selectclass", "客户", "remark", ""}
    End Function
End Class
