Imports System.Text.RegularExpressions
Imports Xunit
Imports b2b.Tests.Site

''' <summary>
''' Back office, part 2: members (list, level, edit, delete, applications, points, mail, registration, pictures),
''' companies and star companies, trade leads, showroom products, shop goods and orders, classified ads and their
''' categories, job-seeker accounts. Each test makes its own members and items through the site.
''' </summary>
Public Class MembersAdminTests

    ' ---------- members ----------

    <Fact>
    Public Sub AdminListsEditsLevelsAndDeletesMembers()
        ' The member is registered through its own Site instance, kept apart from the admin one.
        ' The keyword search must narrow the level-3 list to this member, because the id regex on
        ' the next line takes the first hidden id input on the page.
        Dim admin = New Site().AsAdmin()
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        Dim list = admin.Post("/Admin/Member_manage.aspx?usertype=3", "keyword", uid)
        Dim id = Regex.Match(list, "name=""id"" value=""(\d+)""").Groups(1).Value
        Assert.Contains(">" & uid & "<", list)
        ' The edit form is read only to get the stored M_Password value. Posting it back unchanged
        ' lets the edits below change the name, email and company without also changing the
        ' password.
        Dim form = admin.GetPage("/Admin/Member_manage_edit.aspx?id=" & id & "&usertype=3&Strurl=Member_manage.aspx")
        Dim hash = Regex.Match(form, "name=""M_Password"" value=""([^""]*)""").Groups(1).Value
        ' usertype and Strpower are posted as 3 because the member is still at level 3 here. The
        ' second edit further down posts 6 once the level has changed.
        Assert.Contains("修改成功", admin.Post("/Admin/Member_manage_edit.aspx?id=" & id, "send", "ok", "usertype", "3", "page", "1",
            "Strurl", "Member_manage.aspx", "Strpower", "3", "M_Userid", uid, "M_Password", hash, "M_Name", "改名" & uid,
            "M_Email", uid & "@example.com", "C_Name", "新公司" & uid, "C_unit", "0", "C_mb", "page1"))
        ' The changed M_Name shows in the level-3 list, which confirms the edit reached the member
        ' record and not only the form.
        Assert.Contains("改名" & uid, admin.Post("/Admin/Member_manage.aspx?usertype=3", "keyword", uid))

        ' A level change to 6 moves the member between lists: the next two checks show that
        ' usertype filters the list by the stored level.
        Assert.Contains("会员级别修改成功", admin.Post("/Admin/Member_manage_set.aspx?action=up", "id", id, "M_Habitus", "6", "page", "1", "keyword", ""))
        Assert.DoesNotContain(">" & uid & "<", admin.Post("/Admin/Member_manage.aspx?usertype=3", "keyword", uid))
        Assert.Contains(">" & uid & "<", admin.Post("/Admin/Member_manage.aspx?usertype=6", "keyword", uid))
        ' This second edit changes the company name again, with the level fields set to 6. The
        ' next check reads the member's public page without logging in, to show the new company
        ' name reaches the public site.
        Assert.Contains("修改成功", admin.Post("/Admin/Member_manage_edit.aspx?id=" & id, "send", "ok", "usertype", "6", "page", "1",
            "Strurl", "Member_manage.aspx", "Strpower", "6", "M_Userid", uid, "M_Password", hash, "M_Name", "改名" & uid,
            "M_Email", uid & "@example.com", "C_Name", "网站" & uid, "C_unit", "0", "C_mb", "page1"))
        Assert.Contains("网站" & uid, New Site().GetPage("/Member/" & uid & "/index.html"))

        ' The login that follows uses the password 123456. So this send=pass request is expected
        ' to set the member's password to that value, and it must come before the login.
        admin.GetPage("/Admin/Member_manage.aspx?usertype=6&send=pass&id=" & id)
        Assert.Contains("User_system_main.aspx", New Site().Login(uid, "123456"))

        ' Deletion is a form post carrying the id. Afterwards the keyword search of the level-6
        ' list no longer shows the member.
        admin.Post("/Admin/Member_manage.aspx?usertype=6&send=del", "id", id)
        Assert.DoesNotContain(">" & uid & "<", admin.Post("/Admin/Member_manage.aspx?usertype=6", "keyword", uid))
    End Sub

    <Fact>
    Public Sub AdminReviewsAndDeletesUpgradeApplication()
        ' The member logs in on its own session to submit an upgrade application of type 11. The
        ' admin then looks for it in the paged application list.
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        member.AsMember(uid)
        Assert.Contains("申请表单已提交成功", member.PostFrom("/user/User_system_updata.aspx", "Strsend", "isok", "type", "11", "firstName", "Li",
            "sex", "先生", "companyName", "Co" & uid, "jobTitle", "CEO", "phoneCountry", "86", "phoneArea", "10", "phoneNumber", "1",
            "mobileNo", "139", "Email", uid & "@example.com"))
        Dim admin = New Site().AsAdmin()
        ' FindPage is used because the application list is paged, and older applications from
        ' other tests may push this one past the first page.
        Dim page = FindPage(admin, "/Admin/Member_manage_sq.aspx", "<td>" & uid & "</td>")
        ' Group 1 is the checkbox value of the application row, which is used to delete it. Group
        ' 2 is the id in that row's Member_manage_set link, which opens the level form for the
        ' applying member.
        Dim row = Regex.Match(page, "value=""(\d+)"" /></td>\s*<td>\d+</td>\s*<td>" & uid & "</td>[\s\S]*?Member_manage_set\.aspx\?id=(\d+)")
        Assert.True(row.Success)
        Assert.Contains("name=""M_Habitus""", admin.GetPage("/Admin/Member_manage_set.aspx?id=" & row.Groups(2).Value))
        ' A GET carrying the application id removes the application. After it, no page of the list
        ' contains the member name, so FindPage returns Nothing.
        admin.GetPage("/Admin/Member_manage_sq.aspx?id=" & row.Groups(1).Value)
        Assert.Null(FindPage(admin, "/Admin/Member_manage_sq.aspx", "<td>" & uid & "</td>"))
    End Sub

    <Fact>
    Public Sub AdminCreditsAndClearsMemberPoints()
        Dim admin = New Site().AsAdmin()
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        ' Opening the points page with Adduser fills the D_userid field with that member, which
        ' this assertion checks.
        Assert.Contains("name=""D_userid"" value=""" & uid & """", admin.GetPage("/Admin/Member_jifeng.aspx?Adduser=" & uid))
        ' The first credit and the second one answer with different success texts. The first takes
        ' 50 and the second adds 20, and the balance check below shows the amounts add up (50 + 20
        ' = 70) rather than replace each other.
        Assert.Contains("充点成功", admin.Post("/Admin/Member_jifeng.aspx", "strsend", "isok", "D_userid", uid, "D_num", "50"))
        Assert.Contains("修改点数成功", admin.Post("/Admin/Member_jifeng.aspx", "strsend", "isok", "D_userid", uid, "D_num", "20"))
        Dim row = PointsRow(admin, uid)
        Assert.Equal("70", row.Groups(2).Value)
        ' The clear action takes the row id from group 1. It zeroes the balance but keeps the row,
        ' since PointsRow still finds the member afterwards, with 0.
        Assert.Contains("清除成功", admin.GetPage("/Admin/Member_jifeng.aspx?action=esc&id=" & row.Groups(1).Value))
        Assert.Equal("0", PointsRow(admin, uid).Groups(2).Value)
    End Sub

    <Fact>
    Public Sub NewestMemberCountLinksTheMemberEditPage()
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        ' The count include lists the newest members as unquoted links. The capture takes the href
        ' up to a space or '>', and the test relies on the just-registered member being among
        ' those listed.
        Dim link = Find(New Site().GetPage("/Include/I_count.aspx"), "<a href=([^ >]+)>" & uid & "</a>")
        ' Followed with an admin session, the link leads to a page that carries the member id as a
        ' form value, which is the member edit page.
        Assert.Contains("value=""" & uid & """", New Site().AsAdmin().GetPage(link))
    End Sub

    <Fact>
    Public Sub PointsForUnknownMemberAreRefused()
        ' Unique("nobody") gives a name no test registers, so the points form has no member to
        ' credit and answers with its refusal text.
        Dim html = New Site().AsAdmin().Post("/Admin/Member_jifeng.aspx", "strsend", "isok", "D_userid", Unique("nobody"), "D_num", "5")
        Assert.Contains("您输入的用户登录名或不正确", html)
    End Sub

    <Fact>
    Public Sub AdminMailsAddressesAndMembersThroughTheSmtpStandIn()
        Dim admin = New Site().AsAdmin()
        Dim t = Unique()
        ' The mail server settings are saved first. Both sends that follow go through the server
        ' set here.
        Assert.Contains("name=""C_emailserver""", admin.GetPage("/Admin/Member_send_email.aspx"))
        Assert.Contains("邮件服务器修改成功", admin.Post("/Admin/Member_send_email.aspx", "strsend", "isok", "C_emailserver", "127.0.0.1",
                                                    "C_emailuser", "webmaster@localhost", "C_emailpass", "webmaster"))

        ' Two addresses are given in one comma-separated field. Checking the mailbox of the second
        ' one shows the list is split and sent past its first entry.
        Assert.Contains("邮件群发成功", admin.Post("/Admin/Member_send_email.aspx?action=sendmail", "emailto", "a" & t & "@example.com, b" & t & "@example.com",
                                                "title", "News " & t, "bodymail", "Group mail " & t))
        Assert.Contains("Group mail " & t, MailTo("b" & t & "@example.com"))

        ' The saved template body later becomes the content of the per-member mail, so the check
        ' after sending looks for the same "Hello" text.
        Assert.Contains("邮件模板修改成功", admin.Post("/Admin/Member_send_email.aspx?action=savemailbody", "title", "Notice", "bodymail", "Hello " & t))
        Assert.Contains("Hello " & t, admin.GetPage("/Admin/Member_send_email.aspx"))
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        Dim page = FindPage(admin, "/Admin/Member_sendmail.aspx?groupid=3", "<td>" & uid & "</td>")
        ' The member's row id is the checkbox value just before the serial-number cell and the
        ' user-name cell.
        Dim id = Regex.Match(page, "value=""(\d+)"" /></td>\s*<td>\d+</td>\s*<td>" & uid & "</td>").Groups(1).Value
        ' Only one id is posted, so the result reports exactly one mail sent.
        Assert.Contains("已发送 1 封邮件", admin.Post("/Admin/Member_sendmail_ok.aspx", "id", id, "groupid", "3"))
        Assert.Contains("Hello " & t, MailTo(uid & "@example.com"))
    End Sub

    <Fact>
    Public Sub AdminRegistersMember()
        Dim admin = New Site().AsAdmin()
        Dim uid = Unique("ma")
        ' The availability check runs before and after AddMember. The second answer shows the name
        ' becomes taken as soon as the member is added.
        Assert.Contains("可以注册", admin.GetPage("/Admin/Member_add_check.aspx?u=" & uid))
        ' The category value is the first option of the C_ProductssClas2 select, a pair of digits
        ' joined by '|', so the posted value is one the form itself offers.
        Dim cls = Regex.Match(admin.GetPage("/Admin/Member_add.aspx"), "name=""C_ProductssClas2""[\s\S]*?value=""(\d+\|\d+)""").Groups(1).Value
        Assert.Contains("添加网站会员成功", AddMember(admin, uid, cls))
        Assert.Contains("此用户名已被占用", admin.GetPage("/Admin/Member_add_check.aspx?u=" & uid))
        Assert.Contains("公司" & uid, admin.Post("/Admin/Member_manage.aspx?usertype=3", "keyword", uid))
        ' AddMember sets the password to "pw" & uid, so this login shows the admin-made account
        ' works on the member side.
        Assert.Contains("User_system_main.aspx", New Site().Login(uid, "pw" & uid))
        ' CompanyId logs in with the same password to read the company id. The check looks for the
        ' exact text "2000-1-1" that AddMember posted.
        Assert.Contains("value=""2000-1-1""", admin.GetPage("/Admin/Company_edit.aspx?id=" & CompanyId(New Site(), uid, "pw" & uid))) ' the founding date is kept
    End Sub

    <Fact>
    Public Sub RegisteringATakenMemberNameIsRefused()
        Dim admin = New Site().AsAdmin()
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        ' The name comes from a normal registration, so the admin add form refuses it. The
        ' category value "1|1" is only there to fill the field.
        Assert.Contains("该用户被注册", AddMember(admin, uid, "1|1"))
    End Sub

    <Fact>
    Public Sub AdminBrowsesAndCleansMemberPictureLibrary()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        member.AsMember(uid)
        ' The upload goes through the image upload page as the logged-in member. The stored file
        ' name is read from the FileName parameter in the response.
        Dim upload = member.PostBack("/upload/imageShowload.aspx?imgvalue=I_Pic&imgsmall=I_smallPic", "btnUpload", {}, "file1", "pic.png", Png())
        Dim file = Regex.Match(upload, "FileName=([^&""]+\.png)").Groups(1).Value
        Assert.NotEqual("", file)
        Dim admin = New Site().AsAdmin()
        Dim pics = admin.GetPage("/Admin/OpenMyPic.aspx?userid=" & uid & "&strnum=I_Pic")
        Assert.Contains(file, pics)
        ' The delete link's id is the first one on the library page. The empty-library message
        ' after deleting depends on this member having uploaded only the one picture.
        Dim id = Regex.Match(pics, "action=del&id=(\d+)").Groups(1).Value
        Assert.Contains("您的图库还没有图片", admin.GetPage("/Admin/OpenMyPic.aspx?userid=" & uid & "&strnum=I_Pic&action=del&id=" & id))
    End Sub

    ' ---------- companies ----------

    <Fact>
    Public Sub AdminEditsRecommendsAndDeletesCompany()
        Dim admin = New Site().AsAdmin()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        ' CompanyId leaves the member logged in and returns the id from the member's own company
        ' page. The admin pages below all address the company by that id.
        Dim cid = CompanyId(member, uid)
        Assert.Contains("General", admin.GetPage("/Admin/Company_edit.aspx?id=" & cid)) ' the industry chosen at sign-up
        Dim name = "企业" & uid
        ' The edit posts C_Userid along with the company fields. The next check reads the name
        ' back as the field value on the edit form.
        Assert.Contains("修改成功", admin.Post("/Admin/Company_edit.aspx?id=" & cid, "send", "ok", "C_name", name, "C_cy", "私营",
            "C_mode", "生产型", "C_PurveyProducts", "水泵", "C_buyProducts", "", "C_PeopleCount", "50", "C_Turnover", "", "C_ceo", "王总",
            "C_createTime", "2001-01-01", "C_Certificate", "", "C_RegFund", "100", "C_Info", "简介" & uid, "C_Userid", uid))
        Assert.Contains("value=""" & name & """", admin.GetPage("/Admin/Company_edit.aspx?id=" & cid))

        ' C_Unit carries the attributes as a comma list, and 7 is also posted as tj. The set form
        ' then shows the checkbox with value 7 checked, and the tj=7 list offers the tjpass action
        ' for the company.
        Assert.Contains("企业属性设置成功", admin.Post("/Admin/Company_set.aspx?action=up&id=" & cid, "C_Unit", "1,7", "tj", "7", "page", "1"))
        Assert.Contains("checked", Regex.Match(admin.GetPage("/Admin/Company_set.aspx?id=" & cid), "value=""7""[^>]*>").Value)
        Assert.Contains("Company_action.aspx?action=tjpass&id=" & cid & "&", FindPage(admin, "/Admin/Company_list.aspx?tj=7", name))

        ' Ten points are credited before the recommendation is approved.
        ' RecommendationOfMemberWithoutPointsIsRefused shows that tjpass refuses a member who has
        ' no points.
        admin.Post("/Admin/Member_jifeng.aspx", "strsend", "isok", "D_userid", uid, "D_num", "10")
        Assert.Contains("审核推荐成功", admin.GetPage("/Admin/Company_action.aspx?action=tjpass&id=" & cid & "&tj=7&page=1"))
        ' Once the recommendation is approved, the company's row in the tj=7 list offers esc
        ' (cancel) in place of tjpass.
        Assert.Contains("Company_action.aspx?action=esc&id=" & cid & "&", FindPage(admin, "/Admin/Company_list.aspx?tj=7", name))
        Assert.Contains("取消推荐成功", admin.GetPage("/Admin/Company_action.aspx?action=esc&id=" & cid & "&tj=7&page=1"))

        ' A GET of the tj=0 list with the company id deletes the company. The last check shows the
        ' member account disappears with it.
        admin.GetPage("/Admin/Company_list.aspx?tj=0&id=" & cid)
        Assert.Null(FindPage(admin, "/Admin/Company_list.aspx?tj=0", name))
        Assert.DoesNotContain(">" & uid & "<", admin.Post("/Admin/Member_manage.aspx?usertype=3", "keyword", uid))
    End Sub

    <Fact>
    Public Sub RecommendationOfMemberWithoutPointsIsRefused()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        ' The member is freshly registered and never credited, so the approval finds no points and
        ' refuses.
        Dim html = New Site().AsAdmin().GetPage("/Admin/Company_action.aspx?action=tjpass&id=" & CompanyId(member, uid) & "&tj=0&page=1")
        Assert.Contains("此会员的还没有产生积分", html)
    End Sub

    <Fact>
    Public Sub AdminApprovesEditsAndRemovesStarCompany()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        Dim cid = CompanyId(member, uid)
        member.AsMember(uid)
        ' The member submits its star profile (send=mod). The admin later finds it in the tj=0
        ' list by the name given here.
        Assert.Contains("信息修改成功", member.PostFrom("/user/User_company_star.aspx", "send", "mod", "name", "明星" & uid, "post", "CEO",
                                             "picture", "", "content", "创业故事"))
        Dim admin = New Site().AsAdmin()
        Dim page = FindPage(admin, "/Admin/Company_star.aspx?tj=0", "明星" & uid)
        ' The star entry id is the nid checkbox of the row whose third cell is the member name.
        ' Its second cell is a link whose text is not fixed, so [^<]* skips over it.
        Dim sid = Regex.Match(page, "name=""nid"" value=""(\d+)"" /></td>\s*<td><a [^>]*>[^<]*</a></td>\s*<td>" & uid & "</td>").Groups(1).Value
        Assert.NotEqual("", sid)
        Assert.Contains("创业故事", admin.GetPage("/Admin/star_detail.aspx?id=" & sid))
        ' The detail form posts the entry id as send and pass=1. The entry then moves to the tj=1
        ' list, and the member's own star page shows the approved state.
        Assert.Contains("修改成功", admin.Post("/Admin/star_detail.aspx?id=" & sid, "send", sid, "name", "明星改" & uid, "post", "总经理",
                                             "picture", "", "content", "新故事", "pass", "1"))
        Assert.NotNull(FindPage(admin, "/Admin/Company_star.aspx?tj=1", "明星改" & uid))
        Assert.Contains("已审核", member.GetPage("/user/User_company_star.aspx"))

        ' Posting nid to the list deletes only the star entry. The later GET with the company id
        ' removes the company and, as the final check shows, the member account too.
        admin.Post("/Admin/Company_star.aspx", "nid", sid)
        Assert.Null(FindPage(admin, "/Admin/Company_star.aspx", "明星改" & uid))
        admin.GetPage("/Admin/Company_star.aspx?id=" & cid)
        Assert.DoesNotContain(">" & uid & "<", admin.Post("/Admin/Member_manage.aspx?usertype=3", "keyword", uid))
    End Sub

    ' ---------- trade leads ----------

    <Fact>
    Public Sub AdminPostsModeratesOrdersAndEditsTradeLead()
        Dim admin = New Site().AsAdmin()
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        Dim title = "供应" & uid
        ' The add form is opened with u and usertype, as the admin list links would open it.
        ' LeadRow is used next because the lead list is searched by title.
        Assert.Contains("name=""I_title""", admin.GetPage("/Admin/Info_manage_add.aspx?u=" & uid & "&usertype=3"))
        Assert.Contains("添加成功", PostLead(admin, uid, title))
        Dim row = LeadRow(admin, title)
        Dim id = Regex.Match(row, "name=""id"" value=""(\d+)""").Groups(1).Value
        ' A lead posted by the admin comes out already approved, so the first toggle below goes
        ' the other way, cancelling the approval.
        Assert.Contains("<td>已审核</td>", row)

        ' Each update action is followed by a fresh LeadRow read, because the list shows one state
        ' cell per lead. The order cancel, recommend, hot is the order in which the state cell is
        ' checked.
        Assert.Contains("取消审核成功", admin.GetPage("/Admin/Info_manage_update.aspx?action=cshenghe&id=" & id))
        Assert.Contains("<td>未审核</td>", LeadRow(admin, title))
        Assert.Contains("商机推荐成功", admin.GetPage("/Admin/Info_manage_update.aspx?action=tuijian&id=" & id))
        Assert.Contains("<td>推荐</td>", LeadRow(admin, title))
        Assert.Contains("热点商机推荐成功", admin.GetPage("/Admin/Info_manage_update.aspx?action=hot&id=" & id))
        Assert.Contains("<td>热门</td>", LeadRow(admin, title))
        ' paixu with no value sets the sort number to 5. The paixu.set form then posts an explicit
        ' 9, and the row shows it.
        Assert.Contains("设置成功", admin.GetPage("/Admin/Info_manage_update.aspx?action=paixu&id=" & id))
        Assert.Contains("<td>5</td>", LeadRow(admin, title))
        Assert.Contains(title, admin.GetPage("/Admin/Info_manage_paixu.set.aspx?id=" & id))
        Assert.Contains("设置成功", admin.Post("/Admin/Info_manage_paixu.set.aspx?action=up&id=" & id, "paixu", "9", "page", "1", "I_unit", ""))
        Assert.Contains("<td>9</td>", LeadRow(admin, title))

        Dim form = admin.GetPage("/Admin/Info_manage_edit.aspx?id=" & id)
        Assert.Contains("value=""" & title & """", form)
        ' s1 and s2 take the first option value of each category select on the edit form, so the
        ' edit posts categories the form offers.
        Dim s1 = Regex.Match(form, "name=""s1"">[\s\S]*?value=""(\d+)""").Groups(1).Value
        Dim s2 = Regex.Match(form, "name=""s2"">[\s\S]*?value=""(\d+)""").Groups(1).Value
        ' I_type 2 changes the lead's type, and the check reads that type cell from the row of the
        ' renamed lead.
        Assert.Contains("修改成功", admin.Post("/Admin/Info_manage_edit.aspx?id=" & id, "send", "ok", "I_type", "2", "I_title", "求购" & uid,
            "s1", s1, "s2", s2, "s3", "DN80", "I_CountNumber", "5", "I_price", "面议", "I_packageexplain", "", "I_explain", "改过", "I_Userid", uid))
        Assert.Contains("<td>求购</td>", LeadRow(admin, "求购" & uid))

        ' The delete posts the ticked id with the list's paging and filter fields. LeadRow then
        ' returns the empty string, because Regex.Match gives an empty Value when no row is left.
        admin.Post("/Admin/info_manage.aspx?send=delall", "id", id, "page", "1", "keyword", "", "I_type", "", "M_user", "")
        Assert.Equal("", LeadRow(admin, "求购" & uid))
        ' nothing ticked: the list comes back
        Assert.Contains("<title>供求信息管理</title>", admin.Post("/Admin/info_manage.aspx?send=delall", "page", "1", "keyword", "", "I_type", "", "M_user", ""))
    End Sub

    <Fact>
    Public Sub BulkApprovalApprovesEveryTickedLead()
        Dim admin = New Site().AsAdmin()
        Dim uid = MemberCentreTests.RegisterMember(New Site())
        Dim ids As New List(Of String)
        ' Each lead is posted, its id is read from its row by title, and its approval is cancelled
        ' at once. That way both leads start the bulk step unapproved.
        For Each title In {"供应" & uid, "供应二" & uid}
            PostLead(admin, uid, title)
            ids.Add(Regex.Match(LeadRow(admin, title), "name=""id"" value=""(\d+)""").Groups(1).Value)
            admin.GetPage("/Admin/Info_manage_update.aspx?action=cshenghe&id=" & ids.Last())
        Next
        ' The id field is repeated once per ticked lead, as checked boxes of the same name are
        ' posted. Both rows must turn approved for the test to pass.
        admin.Post("/Admin/Info_MakeHtml.aspx?send=shenheall", "id", ids(0), "id", ids(1), "page", "1", "keyword", "", "I_type", "", "M_user", "")
        Assert.Contains("<td>已审核</td>", LeadRow(admin, "供应" & uid))
        Assert.Contains("<td>已审核</td>", LeadRow(admin, "供应二" & uid))
    End Sub

    <Fact>
    Public Sub LeadForMemberWithoutCompanyIsRefused()
        Dim admin = New Site().AsAdmin()
        Dim uid = Unique("nobody")
        ' The name was never registered, so there is no company to attach the lead to. The add
        ' page opened without u reports that no member exists.
        Assert.Contains("该用户还没有创建公司库", PostLead(admin, uid, "供应" & uid))
        Assert.Contains("会员不存在", admin.GetPage("/Admin/Info_manage_add.aspx"))
    End Sub

    ' ---------- showroom products ----------

    <Fact>
    Public Sub AdminApprovesPromotesEditsAndDeletesShowroomProduct()
        Dim admin = New Site().AsAdmin()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        Dim name = "展品" & uid
        ' isprice 0 makes a showroom product. A member-posted product starts unapproved, so it is
        ' looked for in the nopass list.
        Dim id = MemberProduct(member, uid, name, 0)
        Assert.NotNull(FindPage(admin, "/Admin/products_manage_nopass.aspx", name))
        ' The set form is filled with the owner's email, which is built from the member id at
        ' registration.
        Assert.Contains("name=""stremail"" value=""" & uid & "@example.com""", admin.GetPage("/Admin/products_manage_set.aspx?id=" & id))

        ' SetProduct with unit 1 and unitb 1 approves the product and puts it in the recommended
        ' list. The new member's balance is then exactly 1, so approval is expected to add one
        ' point.
        Assert.Contains("设置成功", SetProduct(admin, "/Admin/products_manage_set.aspx", id, uid, "1", "1"))
        Assert.NotNull(FindPage(admin, "/Admin/products_manage_passed.aspx", name))
        Assert.Equal("1", PointsRow(admin, uid).Groups(2).Value)
        Assert.Contains("action=ok&id=" & id & """", FindPage(admin, "/Admin/products_manage_tuijian.aspx", name))
        ' Confirming with action=ok removes the product's ok link from the page. action=del then
        ' takes the product off the recommended list altogether.
        Assert.DoesNotContain("action=ok&id=" & id & """", admin.GetPage("/Admin/products_manage_tuijian.aspx?action=ok&id=" & id))
        admin.GetPage("/Admin/products_manage_tuijian.aspx?action=del&id=" & id)
        Assert.Null(FindPage(admin, "/Admin/products_manage_tuijian.aspx", name))

        Dim hot = MemberProduct(member, uid, "热" & name, 0)
        ' A second product set with unitb 3 goes to the hot list and not the recommended one. It
        ' passes through the same ok and del steps there.
        SetProduct(admin, "/Admin/products_manage_set.aspx", hot, uid, "1", "3")
        Assert.Contains("action=ok&id=" & hot & """", FindPage(admin, "/Admin/products_manage_hot.aspx", "热" & name))
        Assert.DoesNotContain("action=ok&id=" & hot & """", admin.GetPage("/Admin/products_manage_hot.aspx?action=ok&id=" & hot))
        admin.GetPage("/Admin/products_manage_hot.aspx?action=del&id=" & hot)
        Assert.Null(FindPage(admin, "/Admin/products_manage_hot.aspx", "热" & name))

        Assert.Contains("修改成功", EditProduct(admin, "/Admin/products_manage_edit.aspx", id, uid, "改" & name))
        Assert.NotNull(FindPage(admin, "/Admin/products_manage_passed.aspx", "改" & name))
        ' The passed list deletes the ids given in one comma-separated value, so both products go
        ' in one request.
        admin.GetPage("/Admin/products_manage_passed.aspx?id=" & id & "," & hot)
        Assert.Null(FindPage(admin, "/Admin/products_manage_passed.aspx", "改" & name))
    End Sub

    ' ---------- shop goods and orders ----------

    <Fact>
    Public Sub AdminApprovesPromotesEditsAndDeletesShopGoods()
        Dim admin = New Site().AsAdmin()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        Dim name = "商品" & uid
        ' isprice 1 makes shop goods. These go through the shop lists, which mirror the showroom
        ' steps of the previous test.
        Dim id = MemberProduct(member, uid, name, 1)
        Assert.NotNull(FindPage(admin, "/Admin/Shopping_manage_nopass.aspx", name))

        Assert.Contains("设置成功", SetProduct(admin, "/Admin/shopping_manage_set.aspx", id, uid, "1", "1"))
        Assert.NotNull(FindPage(admin, "/Admin/Shopping_manage_passed.aspx", name))
        Assert.Contains("action=ok&id=" & id & """", FindPage(admin, "/Admin/shopping_manage_tuijian.aspx", name))
        Assert.DoesNotContain("action=ok&id=" & id & """", admin.GetPage("/Admin/shopping_manage_tuijian.aspx?action=ok&id=" & id))
        admin.GetPage("/Admin/shopping_manage_tuijian.aspx?action=del&id=" & id)
        Assert.Null(FindPage(admin, "/Admin/shopping_manage_tuijian.aspx", name))

        Dim hot = MemberProduct(member, uid, "热" & name, 1)
        SetProduct(admin, "/Admin/shopping_manage_set.aspx", hot, uid, "1", "3")
        Assert.Contains("action=ok&id=" & hot & """", FindPage(admin, "/Admin/Shopping_manage_hot.aspx", "热" & name))
        Assert.DoesNotContain("action=ok&id=" & hot & """", admin.GetPage("/Admin/Shopping_manage_hot.aspx?action=ok&id=" & hot))
        admin.GetPage("/Admin/Shopping_manage_hot.aspx?action=del&id=" & hot)
        Assert.Null(FindPage(admin, "/Admin/Shopping_manage_hot.aspx", "热" & name))

        ' The price 88 passed to EditProduct must show as its own cell in the passed list, so the
        ' shop edit is shown to keep the price.
        Assert.Contains("修改成功", EditProduct(admin, "/Admin/shopping_manage_edit.aspx", id, uid, "改" & name, "88"))
        Assert.Contains("<td>88</td>", FindPage(admin, "/Admin/Shopping_manage_passed.aspx", "改" & name))
        admin.GetPage("/Admin/Shopping_manage_passed.aspx?id=" & id & "," & hot)
        Assert.Null(FindPage(admin, "/Admin/Shopping_manage_passed.aspx", "改" & name))
    End Sub

    <Fact>
    Public Sub ShopRecommendationChargesRecommendPointsAndItsCancelRemovesTheShopPage()
        Dim admin = New Site().AsAdmin()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        Dim id = MemberProduct(member, uid, "荐" & uid, 1)
        ' The goods are approved and recommended first. The 30 points make sure the balance can
        ' cover the charge set below.
        SetProduct(admin, "/Admin/shopping_manage_set.aspx", id, uid, "1", "1")
        admin.Post("/Admin/Member_jifeng.aspx", "strsend", "isok", "D_userid", uid, "D_num", "30")
        Dim points = CInt(PointsRow(admin, uid).Groups(2).Value)
        ' The recommend and hot charges are site-wide settings. The Finally block puts both back
        ' to 0 even if the confirm request throws, so other tests are not charged.
        admin.Post("/Admin/Admin_adv_config.aspx?action=edit", "products_tj", "10", "products_hot", "20")
        Try
            admin.GetPage("/Admin/shopping_manage_tuijian.aspx?action=ok&id=" & id)
        Finally
            admin.Post("/Admin/Admin_adv_config.aspx?action=edit", "products_tj", "0", "products_hot", "0")
        End Try
        ' The balance after confirming must be exactly 10 below the balance read before, 10 being
        ' the charge set for recommending.
        Assert.Equal(CStr(points - 10), PointsRow(admin, uid).Groups(2).Value)

        ' The static page is expected under the site folder as Shopping/detail_<id>.html, and the
        ' make-html request asks for that single item.
        Dim page = IO.Path.Combine(Root(), "002_solteTec", "site", "Shopping", "detail_" & id & ".html")
        admin.GetPage("/Admin/Admin_MakeHtml.aspx?action=1&channel=Shopping&id=" & id)
        ' The file may appear after the request returns, so the loop polls up to 60 times at 500
        ' ms, about 30 seconds, and stops as soon as it exists.
        For i = 1 To 60
            If IO.File.Exists(page) Then Exit For
            Threading.Thread.Sleep(500)
        Next
        Assert.True(IO.File.Exists(page), "not made: " & page)
        ' Cancelling the recommendation must also delete the generated page, which the last check
        ' reads straight from disk.
        admin.GetPage("/Admin/shopping_manage_tuijian.aspx?action=del&id=" & id)
        Assert.False(IO.File.Exists(page))
    End Sub

    <Fact>
    Public Sub AdminFindsAndDeletesShopOrder()
        Dim member = New Site()
        Dim uid = MemberCentreTests.RegisterMember(member)
        Dim id = MemberProduct(member, uid, "商品" & uid, 1)
        Dim admin = New Site().AsAdmin()
        ' unitb 0 approves the goods without promoting them, which is enough for the public order
        ' form to be used.
        SetProduct(admin, "/Admin/shopping_manage_set.aspx", id, uid, "1", "0")
        Dim buyer = New Site()
        ' The buyer opens the order form for the goods before posting the order, as a browser
        ' would. The post itself carries no goods id.
        buyer.GetPage("/Shopping/ShoppingForm.aspx?id=" & id)
        Dim buyerName = "买家" & uid
        buyer.Post("/Shopping/send.aspx", "company", "BuyCo", "name", buyerName, "Tel", "010-1", "email", "buyer@example.com", "to", "",
                   "M_Adder", "Road 3", "NeedInvoice", "0", "ZipCode", "100000", "M_Combined", "139", "InvoiceContent", "", "body", "please ship")
        Dim list = admin.GetPage("/Admin/Shopping_manage_order.aspx?key=" & Uri.EscapeDataString(buyerName))
        Assert.Contains("商品" & uid, list)
        ' The order id and the order date link are taken from the first row of the search by buyer
        ' name. That name contains the unique member id, so only this order is expected to match.
        Dim oid = Regex.Match(list, "name=""id"" value=""(\d+)""").Groups(1).Value
        Dim time = Regex.Match(list, "nowdate=([^""]+)""").Groups(1).Value
        ' Listing by the captured nowdate value must also show the buyer, which checks the date
        ' filter with a value the page produced itself.
        Assert.Contains("<td>" & buyerName & "</td>", admin.GetPage("/Admin/Shopping_manage_order.aspx?nowdate=" & time))
        admin.GetPage("/Admin/Shopping_manage_order.aspx?id=" & oid)
        Assert.DoesNotContain("<td>" & buyerName & "</td>", admin.GetPage("/Admin/Shopping_manage_order.aspx?key=" & Uri.EscapeDataString(buyerName)))
        ' Once the order is deleted, the goods are removed through the nopass list with their id,
        ' and they no longer appear among the passed goods.
        admin.GetPage("/Admin/Shopping_manage_nopass.aspx?id=" & id)
        Assert.Null(FindPage(admin, "/Admin/Shopping_manage_passed.aspx", "商品" & uid))
    End Sub

    ' ---------- classified ads ----------

    <Fact>
    Public Sub AdminPostsModeratesAndEditsClassifiedAds()
        Dim admin = New Site().AsAdmin()
        Dim t = Unique()
        ' The category is the first option of the dlei select, so the ad uses a category that
        ' exists on this site.
        Dim type = Regex.Match(admin.GetPage("/Admin/Classad_add.aspx"), "name=""dlei""><option value=""([^""]+)""").Groups(1).Value
        ' A successful add answers with the ad management page itself, which is why the check
        ' looks for its heading text rather than a success message.
        Assert.Contains("分类广告管理", PostAd(admin, "出售" & t, type, "0"))
        Dim list = admin.Post("/Admin/Classad_list.aspx", "keyword", "出售" & t)
        Dim adid = Regex.Match(list, "name=""adid"" value=""(\d+)""").Groups(1).Value
        Assert.Contains("<td>已审核</td>", list)
        Assert.Contains(t, admin.GetPage("/Admin/Classad_list.aspx?type=" & Uri.EscapeDataString(type)))

        Dim form = admin.GetPage("/Admin/Classad_edit.aspx?id=" & adid)
        Assert.Contains("value=""出售" & t & """", form)
        ' The edit sets dtop, dshouye and dhot to 1 and a nonzero dmoney. After it the ad is back
        ' among unapproved ads, and each of the four views below lists it.
        admin.Post("/Admin/Classad_edit.aspx?id=" & adid, "dtitle", "急售" & t, "dlei", type, "dcolor", "", "dbgcolor1", "", "dcu", "0",
                   "dispic", "no", "dpic", "", "dtext", "改过", "dusername", "王五", "dcardid", "", "dtel", "13800000000", "dstop", "2030-01-01",
                   "dtop", "1", "durl", "", "dshouye", "1", "dhot", "1", "dmoney", "5", "dmark", "0")
        Assert.Contains("急售" & t, admin.Post("/Admin/Classad_nopass.aspx", "keyword", t))
        For Each view In {"Classad_shouye", "Classad_fufeiad", "Classad_gudingad", "Classad_hotad"}
            Assert.Contains("急售" & t, admin.Post("/Admin/" & view & ".aspx", "keyword", t))
        Next
        ' Auditing by adid takes the ad off the unapproved list. The delete after it is checked
        ' against the full list.
        Assert.Contains("审核成功", admin.Post("/Admin/Classad_nopass.aspx?action=audit", "adid", adid))
        Assert.DoesNotContain("急售" & t, admin.Post("/Admin/Classad_nopass.aspx", "keyword", t))

        Assert.Contains("删除成功", admin.Post("/Admin/Classad_list.aspx?action=del", "adid", adid))
        Assert.DoesNotContain("急售" & t, admin.Post("/Admin/Classad_list.aspx", "keyword", t))
    End Sub

    <Fact>
    Public Sub TextExpiryFromTheEditFormIsStoredAsADate()
        Dim admin = New Site().AsAdmin()
        Dim t = Unique()
        ' The ad is created with dstop 30. The edit then sends dstop as month/day/year text with a
        ' time.
        PostAd(admin, "出售" & t, "General", "0")
        Dim adid = Regex.Match(admin.Post("/Admin/Classad_list.aspx", "keyword", t), "name=""adid"" value=""(\d+)""").Groups(1).Value
        admin.Post("/Admin/Classad_edit.aspx?id=" & adid, "dtitle", "出售" & t, "dlei", "General", "dstop", "01/14/2099 00:00:00", "dmoney", "0")
        ' The stored value is read back by SQL. The stop > getdate() condition also proves it was
        ' kept as a future date, rendered in the grid as 2099-01-14 00:00:00.
        Dim rows = SqlPlusTests.Grid(SqlPlusTests.Run(admin, "select stop from Asean_classad where adid=" & adid & " and stop>getdate()"))
        Assert.Contains("<td>2099-01-14 00:00:00</td>", rows)
    End Sub

    <Fact>
    Public Sub AdminApprovesAndDeletesAdsFromTheBulkHandler()
        Dim admin = New Site().AsAdmin()
        Dim t = Unique()
        Dim type = Regex.Match(admin.GetPage("/Admin/Classad_add.aspx"), "name=""dlei""><option value=""([^""]+)""").Groups(1).Value
        ' A fee of 3 puts the ad in the fufeiad view, which is where its id is read.
        PostAd(admin, "求租" & t, type, "3")
        Dim adid = Regex.Match(admin.Post("/Admin/Classad_fufeiad.aspx", "keyword", t), "name=""adid"" value=""(\d+)""").Groups(1).Value
        Assert.Contains("审核成功", admin.Post("/Admin/Classad_del.aspx?action=audit", "adid", adid))
        Assert.Contains("删除成功", admin.Post("/Admin/Classad_del.aspx?action=del", "adid", adid))
        Assert.DoesNotContain("求租" & t, admin.Post("/Admin/Classad_fufeiad.aspx", "keyword", t))
        ' An empty adid gives the handler's parameter error, not a silent success.
        Assert.Contains("参数错误", admin.Post("/Admin/Classad_del.aspx?action=del", "adid", ""))
    End Sub

    <Fact>
    Public Sub NonNumericAdFeeIsRefused()
        Dim admin = New Site().AsAdmin()
        Dim t = Unique()
        ' The fee "abc" is refused, and the keyword search shows no ad was saved.
        Assert.Contains("信息费用请填写数字", PostAd(admin, "出售" & t, "General", "abc"))
        Assert.DoesNotContain(t, admin.Post("/Admin/Classad_list.aspx", "keyword", t))
    End Sub

    <Fact>
    Public Sub AdminManagesAndMergesAdCategories()
        Dim admin = New Site().AsAdmin()
        Dim t = Unique()
        ' Two categories are added, each with its own indexid and colorshow. The second is later
        ' the merge target and the one deleted.
        admin.Post("/Admin/Classad_type.aspx?action=add", "name", "甲" & t, "indexid", "50", "indexshow", "1", "colorshow", "2")
        admin.Post("/Admin/Classad_type.aspx?action=add", "name", "乙" & t, "indexid", "51", "indexshow", "1", "colorshow", "3")
        Dim types = admin.GetPage("/Admin/Classad_type.aspx")
        Assert.Contains("value=""乙" & t & """", types)
        ' The category id is read from the edit link of the row whose name text box holds the
        ' first category's name, since the list shows names as editable inputs.
        Dim aid = Regex.Match(types, "action=edit&id=(\d+)""[^<]*>\s*<td>\d+</td>\s*<td><input type=""text"" name=""name"" value=""甲" & t & """").Groups(1).Value
        Assert.NotEqual("", aid)
        PostAd(admin, "广告" & t, "甲" & t, "0")
        ' Renaming the category to 丙 carries its ad along: the list filtered by the new name still
        ' shows the ad.
        admin.Post("/Admin/Classad_type.aspx?action=edit&id=" & aid, "name", "丙" & t, "indexid", "50", "indexshow", "1", "colorshow", "")
        Assert.Contains("广告" & t, admin.GetPage("/Admin/Classad_list.aspx?type=" & Uri.EscapeDataString("丙" & t)))

        Assert.Contains("option value=""丙" & t & """", admin.GetPage("/Admin/Classad_fixtype.aspx"))
        ' Merging 丙 into 乙 removes 丙 from the category list and moves its ad under 乙, as the next
        ' two checks show.
        Assert.Contains("栏目合并成功", admin.Post("/Admin/Classad_fixtype.aspx", "action", "ok", "cata_1", "丙" & t, "cata_2", "乙" & t, "checkbox", "checkbox"))
        Assert.DoesNotContain("丙" & t, admin.GetPage("/Admin/Classad_type.aspx"))
        Assert.Contains("广告" & t, admin.GetPage("/Admin/Classad_list.aspx?type=" & Uri.EscapeDataString("乙" & t)))

        ' Deletion goes by category name. The ad filed under it disappears from the keyword search
        ' as well.
        admin.GetPage("/Admin/Classad_type.aspx?action=del&name=" & Uri.EscapeDataString("乙" & t))
        Assert.DoesNotContain("乙" & t, admin.GetPage("/Admin/Classad_type.aspx"))
        Assert.DoesNotContain("广告" & t, admin.Post("/Admin/Classad_list.aspx", "keyword", t))
    End Sub

    <Fact>
    Public Sub MergingACategoryIntoItselfOrNoneIsRefused()
        Dim admin = New Site().AsAdmin()
        ' Merging a category into itself is refused, and so is a source value of "0", which stands
        ' for no choice in the select.
        Assert.Contains("要操作的分类不能相同", admin.Post("/Admin/Classad_fixtype.aspx", "action", "ok", "cata_1", "General", "cata_2", "General"))
        Assert.Contains("请选择您要操作的分类", admin.Post("/Admin/Classad_fixtype.aspx", "action", "ok", "cata_1", "0", "cata_2", "General"))
    End Sub

    ' ---------- job seekers ----------

    <Fact>
    Public Sub AdminFindsAndDeletesJobSeekerAccount()
        Dim uname = Unique("js")
        ' The job-seeker account is registered through the public jobs page. Call discards the
        ' returned page, since only the admin list is checked.
        Call New Site().Post("/jobs/Member.aspx", "send", "isok", "uname", uname, "pwd", "pw1234", "email", uname & "@example.com")
        Dim admin = New Site().AsAdmin()
        Assert.Contains("<td>" & uname & "</td>", admin.GetPage("/Admin/Job_person_list.aspx?key=" & uname))
        ' Passing the name as del deletes the account. The same keyword search then no longer
        ' shows it.
        admin.GetPage("/Admin/Job_person_list.aspx?key=" & uname & "&del=" & uname)
        Assert.DoesNotContain("<td>" & uname & "</td>", admin.GetPage("/Admin/Job_person_list.aspx?key=" & uname))
    End Sub

    ' ---------- helpers ----------

    ''' <summary>The first page of a paged admin list that contains the text, or Nothing.</summary>
    Private Shared Function FindPage(ByVal site As Site, ByVal path As String, ByVal text As String) As String
        ' The first page is read once and reused for p = 1. The page count comes from the "共N页"
        ' text.
        Dim first = site.GetPage(path)
        ' Prefixing "0" makes a missing count parse as 0, and Math.Max then still scans the first
        ' page. For example, "共3页" gives 3, so page=2 and page=3 are also requested.
        Dim pages = CInt("0" & Regex.Match(first, "共(\d+)页").Groups(1).Value)
        For p = 1 To Math.Max(1, pages)
            ' page is appended with & when the path already has a query string, and with ?
            ' otherwise. The first page containing the text is returned, and Nothing means no page
            ' contains it, which callers assert with Assert.Null.
            Dim html = If(p = 1, first, site.GetPage(path & If(path.Contains("?"), "&", "?") & "page=" & p))
            If html.Contains(text) Then Return html
        Next
        Return Nothing
    End Function

    ''' <summary>A member's row in the points list: group 1 the row id, group 2 the balance.</summary>
    Private Shared Function PointsRow(ByVal admin As Site, ByVal uid As String) As Match
        ' If no page lists the member, page is Nothing and Regex.Match throws
        ' ArgumentNullException, so callers must have a points row for the member.
        Dim page = FindPage(admin, "/Admin/Member_jifeng.aspx", "<td>" & uid & "</td>")
        ' The third cell may hold any text and is skipped. The uid is placed into the pattern
        ' unescaped, so it must contain no regex metacharacters.
        Return Regex.Match(page, "<td>(\d+)</td>\s*<td>" & uid & "</td>\s*<td>[^<]*</td>\s*<td>(\d+)</td>")
    End Function

    ''' <summary>The lead's row in the back-office lead list (found by its title).</summary>
    Private Shared Function LeadRow(ByVal admin As Site, ByVal title As String) As String
        ' The keyword search by title is expected to return only this lead, since the pattern
        ' takes the first checkbox row. An empty string is returned when no row matches.
        Dim html = admin.GetPage("/Admin/info_manage.aspx?keyword=" & Uri.EscapeDataString(title))
        Return Regex.Match(html, "<tr>\s*<td><input type=""checkbox"" name=""id""[\s\S]*?</tr>").Value
    End Function

    Private Shared Function PostLead(ByVal admin As Site, ByVal uid As String, ByVal title As String) As String
        ' The category fields s1 and s2 are fixed at 1. The same post is used for the
        ' unknown-member case, where the site refuses it before saving.
        Return admin.Post("/Admin/Info_manage_add.aspx?u=" & uid, "send", "isok", "I_userid", uid, "usertype", "3", "page", "1", "keyword", "",
            "I_Type", "1", "I_title", title, "s1", "1", "s2", "1", "I_Keyword", "水泵", "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30",
            "I_explain", "大量供应", "I_specification", "DN50", "I_CountNumber", "100", "I_packageexplain", "木箱", "I_price", "100元",
            "I_Pic", "", "I_smallPic", "")
    End Function

    Private Shared Function AddMember(ByVal admin As Site, ByVal uid As String, ByVal cls As String) As String
        ' The password is "pw" & uid, which AdminRegistersMember uses to log in. C_CreateTime
        ' "2000-1-1" is the text later read back from the company edit form.
        Return admin.Post("/Admin/Member_add.aspx", "send", "isok", "M_Userid", uid, "M_Password", "pw" & uid, "M_Name", "张三",
            "M_Email", uid & "@example.com", "M_Tel", "86", "M_TelB", "10", "M_TelC", "12345678", "country1", "中国", "province", "北京",
            "city", "北京", "M_Adder", "长安街1号", "M_Zipcode", "100000", "M_Fax", "", "M_Combined", "13900000000", "C_Name", "公司" & uid,
            "C_Cy", "私营", "C_ProductssClas2", cls, "C_Mode", "生产型", "C_PurveyProducts", "水泵", "C_BuyProducts", "", "C_PeopleCount", "10",
            "C_Turnover", "", "C_CEO", "张三", "C_CreateTime", "2000-1-1", "C_Certificate", "", "C_RegFund", "", "C_Url", "www.example.com",
            "C_Info", "简介", "C_oem", "")
    End Function

    ''' <summary>A product (isprice 0 showroom, 1 shop goods) posted by the member through the member centre; its id.</summary>
    Private Shared Function MemberProduct(ByVal member As Site, ByVal uid As String, ByVal name As String, ByVal isprice As Integer) As String
        ' The member is logged in here, so callers need no login of their own. The product is
        ' posted with ID 0 and the isprice value as Isprice.
        member.AsMember(uid)
        Dim html = member.Post("/user/User_products_edit.aspx", "send", "isok", "ID", "0", "P_name", name, "P_pattern", "XB-1", "P_from", "深圳",
            "s1", "1", "s2", "1", "P_Keyword", "水泵", "P_KeywordB", "", "P_KeywordC", "", "P_Explain", "优质产品", "P_Pic", "", "P_smallPic", "",
            "P_MyClassID", "0", "P_M_Habitus", "0", "P_safe", "0", "P_mb_tj", "0", "P_price", "350", "P_danwei", "台", "P_type", "0",
            "Isprice", CStr(isprice))
        ' Any answer without the success text throws with the whole page, so a failed post stops
        ' the test at the cause rather than at a later empty id.
        If Not html.Contains("产品修改成功") Then Throw New InvalidOperationException("product failed: " & html)
        Dim list = member.GetPage("/user/User_products_list.aspx")
        ' The id is taken from the edit link whose text is exactly the product name, with &amp; as
        ' written in the HTML. The name goes into the pattern unescaped, and an empty string comes
        ' back if no link matches.
        Return Regex.Match(list, "User_products_edit\.aspx\?Id=(\d+)&amp;page=[^""]*"">" & name & "<").Groups(1).Value
    End Function

    Private Shared Function SetProduct(ByVal admin As Site, ByVal path As String, ByVal id As String, ByVal uid As String, ByVal unit As String, ByVal unitb As String) As String
        ' The id is posted in the query, as id and as strid. unitb selects the promotion: in these
        ' tests 1 leads to the recommended list, 3 to the hot list and 0 to neither.
        Return admin.Post(path & "?action=up&id=" & id, "id", id, "page", "1", "referrer", "Shopping_manage_passed.aspx", "strid", id,
                          "Struserid", uid, "stremail", "", "strmname", "", "strtitle", "", "P_Unit", unit, "P_Unitb", unitb)
    End Function

    Private Shared Function EditProduct(ByVal admin As Site, ByVal path As String, ByVal id As String, ByVal uid As String, ByVal name As String, Optional ByVal price As String = "350") As String
        ' The default price 350 equals the one MemberProduct posts, so an edit without a price
        ' keeps the same price.
        Return admin.Post(path & "?id=" & id, "send", "ok", "P_name", name, "P_pattern", "XB-2", "s1", "1", "s2", "1", "P_from", "广州",
                          "P_Keyword", "水泵", "P_Userid", uid, "P_explain", "改过", "P_price", price)
    End Function

    Private Shared Function PostAd(ByVal admin As Site, ByVal title As String, ByVal type As String, ByVal money As String) As String
        ' dstop is posted as 30 here, unlike the date text used in the edit. Only the fee in money
        ' varies between callers, and a non-numeric fee is refused.
        Return admin.Post("/Admin/Classad_add.aspx", "action", "add", "dlei", type, "dtitle", title, "dcolor", "#000000", "dbgcolor1", "#FFFFFF",
            "dcu", "0", "dispic", "no", "dpic", "http://", "dtext", "九成新", "dusername", "王五", "dcardid", "", "dtel", "13800000000",
            "dstop", "30", "durl", "", "dtop", "0", "dshouye", "0", "dhot", "0", "dmoney", money)
    End Function

    ''' <summary>The company id of a member (from its own profile page).</summary>
    Private Shared Function CompanyId(ByVal member As Site, ByVal uid As String, Optional ByVal password As String = MemberCentreTests.Password) As String
        ' The member session is left logged in, and callers go on to use it. The company id comes
        ' from the first detail.aspx?Id link on the member's company page.
        member.AsMember(uid, password)
        Return Regex.Match(member.GetPage("/user/user_company_modi.aspx"), "detail\.aspx\?Id=(\d+)").Groups(1).Value
    End Function
End Class
