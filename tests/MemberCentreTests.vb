Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit
Imports b2b.Tests.Site

''' <summary>Member centre, part 1: sign-up, sign-in, account, trade leads, products, orders, inbox, appraisals.</summary>
Public Class MemberCentreTests
    ''' <summary>The password RegisterMember gives every member.</summary>
    Public Const Password As String = "pass1234"

    ''' <summary>Registers a new free member (unique id) through user/rega.aspx and returns its user id.
    ''' Sign in with <c>site.AsMember(id)</c> or, through the login page, with <see cref="Password" />.</summary>
    Public Shared Function RegisterMember(ByVal site As Site) As String
        ' The id is "m" followed by the first 12 hex digits of a new GUID, 13 characters in all,
        ' so each call gets a name that the duplicate-name check in DuplicateUserNameIsRefused
        ' will not reject.
        Dim userid = "m" & Guid.NewGuid().ToString("N").Substring(0, 12)
        ' After the path, PostFrom takes the form fields as alternating name and value arguments.
        ' The password field gets the plain Password constant, and this same value is the one
        ' later sign-ins through the login page rely on.
        Dim html = site.PostFrom("/user/rega.aspx?action=send", "send", "reg", "M_Habitus", "3",
            "J_z_Z_LoginId", userid, "J_z_Z_Md5Password", Password, "J_z_Z_Company", "Company " & userid,
            "J_z_Z_Email", userid & "@example.com", "J_z_Z_FirstName", "Tester", "J_z_Z_Title", "先生",
            "J_z_Z_PhoneCountry", "86", "J_z_Z_PhoneArea", "10", "J_z_Z_PhoneNumber", "12345678",
            "J_z_Z_FaxCountry", "86", "J_z_Z_FaxArea", "10", "J_z_Z_FaxNumber", "87654321", "J_z_Z_MobileNo", "13900000000",
            "CountryListCN", "中国", "provinceCN", "北京", "capitalCN", "北京", "cityCN", "海淀", "J_z_Z_Address", "Street 1",
            "J_z_Z_JobTitle", "Manager", "J_z_Z_BizType", "Maker", "J_z_Z_CategoryId", "1",
            "J_z_Z_SaleKeywords", "steel", "J_z_Z_BuyKeywords", "iron")
        ' The check is for the registration success text. On any other answer it throws with the
        ' whole page in the message, so whichever test called it fails here and shows the server's
        ' reply.
        If Not html.Contains("成功注册") Then Throw New InvalidOperationException("registration failed: " & html)
        Return userid
    End Function

    ' ---------- sign-up and sign-in ----------

    <Fact>
    Public Sub RegisteredMemberUsesTheMemberCentre()
        Dim site = New Site()
        ' Fetches the blank form first to show the sign-up page renders its login-id field before
        ' anything is posted.
        Assert.Contains("name=""J_z_Z_LoginId""", site.GetPage("/user/rega.aspx"))
        Dim id = RegisterMember(site)
        ' a sign-in cookie that names the member but holds no password proves nothing
        Dim forged = New Site()
        ' The second Site starts with no cookies of its own, so this forged value is the only
        ' sign-in state it has.
        forged.SetCookie("MemberLogin", "Dallerio_login=True&Dallerio_userid=" & id & "&sms_Userid=" & id)
        ' Location gives the redirect target of the request; a refused visitor is sent to the
        ' login page rather than shown the member home.
        Assert.Contains("login.aspx", forged.Location("/user/User_system_main.aspx"))
        ' AsMember signs this Site in as the member and is chained straight into GetPage, so the
        ' home page is fetched with that member's session.
        Dim home = site.AsMember(id).GetPage("/user/User_system_main.aspx")
        Assert.Contains(id, home)
        ' A fresh registration shows the free-member level label on the home page.
        Assert.Contains("免费会员", home)
    End Sub

    <Fact>
    Public Sub DuplicateUserNameIsRefused()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        ' Reuses the existing id but with a different company and email, so the login id is the
        ' only thing that clashes.
        Dim html = site.PostFrom("/user/rega.aspx?action=send", "send", "reg", "M_Habitus", "3", "J_z_Z_LoginId", id,
                             "J_z_Z_Md5Password", "x", "J_z_Z_Company", "Other " & id, "J_z_Z_Email", "o@example.com")
        Assert.Contains("该会员名已被使用", html)
        ' a registration posted from another site is refused before anything is saved
        Dim other = "m" & Guid.NewGuid().ToString("N").Substring(0, 12)
        ' Post is used here where every accepted form elsewhere goes through PostFrom, and the
        ' page answers with the refusal for data submitted from outside.
        Assert.Contains("禁止从外部提交数据", site.Post("/user/rega.aspx?action=send", "J_z_Z_LoginId", other, "J_z_Z_Md5Password", "x", "J_z_Z_Company", "Other"))
        ' Signing in as the unused name fails with the unknown-user text, which shows the refused
        ' registration left no account behind.
        Assert.Contains("用户名不正确", site.Login(other, "x"))
    End Sub

    <Fact>
    Public Sub MemberSignsInThroughTheLoginPage()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        ' The login page must offer the password field that Login fills in.
        Assert.Contains("name=""UserPWD""", site.GetPage("/user/index.aspx"))
        ' A successful Login returns the member-centre frameset, checked through its left and main
        ' frame pages.
        Dim html = site.Login(id, Password)
        Assert.Contains("User_system_Left.aspx", html)
        Assert.Contains("User_system_main.aspx", html)
        ' Once signed in, the login page itself redirects to the member-centre index instead of
        ' showing the form again.
        Assert.Contains("User_system_index.aspx", site.Location("/user/index.aspx"))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAtLogin()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        ' A wrong password gets the password error, not the user-name error, so the account is
        ' known to exist.
        Assert.Contains("密码不正确", site.Login(id, "wrong"))
        ' the security code is asked whatever the form says, and a code is good for one try only
        Assert.Contains("验证码不正确", site.PostFrom("/user/login.aspx", "send", "login", "B_code", "false", "Userid", id, "UserPWD", Password))
        ' The code is used twice below. The first try has a wrong password and fails on the
        ' password, so the code itself passed. The second try has the right password but the same
        ' code, and it is refused on the code, which shows a code is spent after one use.
        Dim code = ReadCode(site)
        Assert.Contains("密码不正确", site.PostFrom("/user/login.aspx", "send", "login", "Checkcode", code, "Userid", id, "UserPWD", "wrong"))
        Assert.Contains("验证码不正确", site.PostFrom("/user/login.aspx", "send", "login", "Checkcode", code, "Userid", id, "UserPWD", Password))
        ' Prefixing "nobody" gives a name that was never registered, which gets the user-name
        ' error.
        Assert.Contains("用户名不正确", site.Login("nobody" & id, Password))
        SetLevel(id, 1) ' stopped by the administrator: refused before the sign-in cookies are written
        ' A new Site is used so that no cookie from the earlier sign-ins on the first one can let
        ' the stopped member in.
        Dim stopped = New Site()
        Assert.Contains("用户名或密码有误", stopped.Login(id, Password))
        ' No sign-in cookies were written, so the member home still redirects to login.
        Assert.Contains("login.aspx", stopped.Location("/user/User_system_main.aspx"))
    End Sub

    <Fact>
    Public Sub MemberCentreFrameHomeLimitMessageAndSignOut()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        ' AsMember's return value is ignored here; the call is made for its effect of signing this
        ' Site in.
        site.AsMember(id)
        ' The index page carries the jumpurl value into its markup, so a caller can open the
        ' centre on a chosen page.
        Assert.Contains("jumpurl-target.aspx", site.GetPage("/user/User_system_index.aspx?jumpurl=jumpurl-target.aspx"))
        Dim left = site.GetPage("/user/User_system_Left.aspx")
        Assert.Contains("免费会员", left)
        Assert.Contains("user_info_add.aspx", left)
        Assert.Contains("欢迎您，" & id, site.GetPage("/user/User_system_main.aspx"))
        ' With Action=Products the error page shows the product-limit message that the product
        ' pages also show at their quota.
        Assert.Contains("产品已达到", site.GetPage("/user/User_system_error.aspx?Action=Products"))
        Assert.Contains("最新商机", site.GetPage("/user/User_system_exit.aspx")) ' /index.html answered by index.aspx
        ' The exit page ended the session, because the member home now shows the login form
        ' instead of the welcome text.
        Assert.Contains("name=""UserPWD""", site.GetPage("/user/User_system_main.aspx"))
    End Sub

    ' ---------- account ----------

    <Fact>
    Public Sub MemberEditsProfileAndEmail()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim form = site.GetPage("/user/user_company_modi.aspx")
        ' The category field checked here is posted below as "0|0", using the same name the form
        ' carries.
        Assert.Contains("name=""C_ProductssClas2""", form)
        ' Every profile field is sent, including empty ones such as C_logo and C_workshop, so the
        ' save works from a complete form.
        Dim html = site.PostFrom("/user/user_company_modi.aspx", "send", "mod", "Strpower", "3", "M_Name", "Wang",
            "M_Email", "w@example.com", "M_Tel", "86", "M_TelB", "21", "M_TelC", "5550000", "country1", "中国", "province", "上海",
            "city", "上海", "M_Adder", "Road 2", "M_Zipcode", "200000", "M_Fax", "86-21-5551111", "M_Combined", "13811112222",
            "C_Name", Unique("Renamed "), "C_Cy", "上海", "C_Mode", "Maker",
            "C_ProductssClas2", "0|0", "C_PurveyProducts", "pipes", "C_BuyProducts", "ore", "C_PeopleCount", "50",
            "C_Turnover", "1M", "C_CEO", "Wang", "C_CreateTimeY", "2001", "C_CreateTimeM", "5", "C_CreateTimeD", "9",
            "C_Certificate", "ISO", "C_RegFund", "1M", "C_logo", "", "C_Url", "example.com", "C_jobs", "CEO", "C_oem", "否",
            "C_output", "100", "C_output1", "t", "C_area", "1000", "C_workshop", "", "C_Info", "About us")
        Assert.Contains("信息修改成功", html)
        Dim home = site.GetPage("/user/User_system_main.aspx")
        ' The zip code and fax posted above appear on the member home, which proves the profile
        ' was stored and not only acknowledged.
        Assert.Contains("200000", home)
        Assert.Contains("86-21-5551111", home)
        ' The email address is changed through a separate page, and that page then shows the new
        ' address as current.
        Assert.Contains("邮件成功", site.PostFrom("/user/user_company_mail.aspx", "send", "mod", "M_Email", "new@example.com"))
        Assert.Contains("new@example.com", site.GetPage("/user/user_company_mail.aspx"))
    End Sub

    <Fact>
    Public Sub MemberChangesPasswordOnlyWithTheOldOne()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        site.AsMember(id)
        ' Only the absence of the success text is asserted, so any refusal message passes as long
        ' as the wrong old password does not change anything.
        Assert.DoesNotContain("密码修改成功", site.PostFrom("/user/User_company_pass.aspx", "send", "mod", "OldM_Password", "bad", "M_Password", "other"))
        Assert.Contains("密码修改成功", site.PostFrom("/user/User_company_pass.aspx", "send", "mod", "OldM_Password", Password, "M_Password", "newpass9"))
        ' Signing in with the new password from a fresh Site shows the change reached the stored
        ' account.
        Assert.Contains("User_system_Left.aspx", New Site().Login(id, "newpass9"))
    End Sub

    <Fact>
    Public Sub MemberManagesPaymentAccounts()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        ' Only the first account is posted with istrue set to 1; the second is added without it.
        site.PostFrom("/user/User_company_pay.aspx?Action=SaveAdd", "banktitle", "Bank One", "bankname", "ICBC", "Banktype", "card", "banknumber", "6222001", "istrue", "1")
        ' The SaveAdd post answers with the account list, and both accounts are checked against
        ' that list.
        Dim list = site.PostFrom("/user/User_company_pay.aspx?Action=SaveAdd", "banktitle", "Bank Two", "bankname", "BOC", "Banktype", "card", "banknumber", "6222002")
        Assert.Contains("Bank One", list)
        ' Takes the id from the first edit link in the list. The check two lines down, that this
        ' id's edit page shows 6222002, confirms the id belongs to Bank Two.
        Dim second = Regex.Match(list, "User_company_payedit.aspx\?id=(\d+)").Groups(1).Value
        ' SetTrue is a plain GET with the account id.
        Assert.Contains("设置成功", site.GetPage("/user/User_company_pay.aspx?Action=SetTrue&ID=" & second))
        Assert.Contains("6222002", site.GetPage("/user/User_company_payedit.aspx?id=" & second))
        ' Posting the edit form with SaveAdd and the id also answers with the list, which now
        ' shows the new title.
        list = site.PostFrom("/user/User_company_payedit.aspx?Action=SaveAdd&id=" & second, "banktitle", "Bank Renamed", "bankname", "BOC", "Banktype", "card", "banknumber", "6222003")
        Assert.Contains("Bank Renamed", list)
        Assert.Contains("删除成功", site.GetPage("/user/User_company_pay.aspx?Action=delbank&id=" & second))
        ' After delbank the list no longer contains the renamed account.
        Assert.DoesNotContain("Bank Renamed", site.GetPage("/user/User_company_pay.aspx"))
    End Sub

    <Fact>
    Public Sub MemberEditsStarEntry()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        ' The empty picture field is accepted, and the entry is saved with only text.
        Assert.Contains("信息修改成功", site.PostFrom("/user/User_company_star.aspx", "send", "mod", "name", "Star Person", "post", "CEO", "picture", "", "content", "Founder story"))
        Dim html = site.GetPage("/user/User_company_star.aspx")
        Assert.Contains("Star Person", html)
        ' A saved star entry is listed as not yet reviewed.
        Assert.Contains("未审核", html)
    End Sub

    <Fact>
    Public Sub MemberAppliesForPaidMembership()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        ' The form must show its company-name field before the application is posted with
        ' Strsend=isok.
        Assert.Contains("name=""companyName""", site.GetPage("/user/User_system_updata.aspx"))
        Assert.Contains("申请表单已提交成功", site.PostFrom("/user/User_system_updata.aspx", "Strsend", "isok", "type", "6", "firstName", "Li",
            "sex", "先生", "companyName", "Co", "jobTitle", "CEO", "phoneCountry", "86", "phoneArea", "10", "phoneNumber", "1", "mobileNo", "139", "Email", "a@example.com"))
    End Sub

    ' ---------- trade leads ----------

    <Fact>
    Public Sub MemberPublishesTradeLeadWithPicture()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        ' PostBack presses btnUpload with no extra fields and attaches the bytes from Png() as
        ' file1. The query names the opener form's picture fields, I_Pic and I_smallPic.
        Dim upload = site.PostBack("/upload/imageShowload.aspx?imgvalue=I_Pic&imgsmall=I_smallPic", "btnUpload", {}, "file1", "pic.png", Png())
        ' The stored file name is read from a FileName= parameter in the upload reply. The match
        ' stops at an ampersand or quote and must end in .png; an empty match fails the next
        ' assertion.
        Dim file = Regex.Match(upload, "FileName=([^&""]+\.png)").Groups(1).Value
        Assert.NotEqual("", file)
        ' Reopening the upload page with the file names produces script that writes the name into
        ' the parent form's I_Pic field; the small copy is addressed under small/.
        Assert.Contains("parent['I_Pic'].value='" & file & "'", site.GetPage("/upload/imageShowload.aspx?imgvalue=I_Pic&imgsmall=I_smallPic&FileName=" & file & "&FileName_small=small/" & file))
        Dim title = Unique("L")
        ' PublishInfo receives the same file name, and it builds the matching small/ path itself.
        Assert.Contains("成功发布", PublishInfo(site, title, file))
        ' A lead that has a picture is listed with "(图)" after its title.
        Assert.Contains(title & "(图)", site.GetPage("/user/User_info_list.aspx"))
        ' The member's picture page lists the uploaded file.
        Assert.Contains(file, site.GetPage("/user/OpenMyPic.aspx"))
    End Sub

    <Fact>
    Public Sub MemberEditsListsAndActsOnTradeLeads()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim title = Unique("L")
        PublishInfo(site, title, "")
        ' InfoId finds the lead's id by its title in the list, so the title has to be unique for
        ' this member.
        Dim id = InfoId(site, title)
        Assert.Contains(title, site.GetPage("/user/user_info_Edit.aspx?Id=" & id))
        ' The edit post changes I_Type to 2 and appends "x" to the title, and the renamed title is
        ' then checked in the list.
        Assert.Contains("修改成功", site.PostFrom("/user/user_info_Edit.aspx?Id=" & id, "send", "isok", "Id", id, "page", "", "company", "Co",
            "I_Type", "2", "I_title", title & "x", "s1", "1", "s2", "1", "I_Keyword", "steel", "I_KeywordB", "", "I_KeywordC", "",
            "I_specification", "", "I_CountNumber", "", "I_packageexplain", "", "I_Pic", "", "I_smallPic", "", "I_pic2", "", "I_smallpic2", "",
            "I_pic3", "", "I_smallpic3", "", "I_explain", "edited"))
        Assert.Contains(title & "x", site.GetPage("/user/User_info_list.aspx"))
        ' The action page picks its operation from S. In these calls 3 withdraws the lead, 2
        ' republishes it and 1 deletes it.
        Assert.Contains("已撤下", site.GetPage("/user/User_Info_action.aspx?S=3&Id=" & id))
        Assert.Contains("重发成功", site.GetPage("/user/User_Info_action.aspx?S=2&Id=" & id))
        ' With the lead now of type 2 and keyword steel, matching redirects to the public search
        ' for keyword steel with I_type=1.
        Assert.Contains("/Info/search.aspx?keyword=steel&I_type=1", site.Location("/user/User_Info_matching.aspx?ID=" & id))
        Assert.Contains("删除成功", site.GetPage("/user/User_Info_action.aspx?S=1&Id=" & id))
        Assert.DoesNotContain(title, site.GetPage("/user/User_info_list.aspx"))
    End Sub

    <Fact>
    Public Sub FreeMemberCannotRecommendTradeLeads()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim title = Unique("L")
        PublishInfo(site, title, "")
        ' A free member's recommend limit is zero, so the page refuses with a limit of 0 items.
        Assert.Contains("您只能推荐0条信息", site.GetPage("/user/User_info_paixu.aspx?action=paixu&scid=1&id=" & InfoId(site, title)))
    End Sub

    <Fact>
    Public Sub TradeLeadQuotaFollowsMembershipLevel()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        ' The quota is read from the list page's "you can publish N" text. If that text is missing
        ' the match is empty and CInt fails the test.
        Dim quota = CInt(Regex.Match(site.GetPage("/user/User_info_list.aspx"), "您可以发布 (\d+) 条").Groups(1).Value)
        ' Publishes exactly quota leads. The titles repeat across runs, but nothing here looks
        ' them up by title.
        For i = 1 To quota
            PublishInfo(site, "Q" & i, "")
        Next
        ' Once the quota is used, the add page shows the limit-reached message instead of the
        ' form.
        Assert.Contains("供求商机已达到", site.GetPage("/user/user_info_add.aspx"))
    End Sub

    ' ---------- products and series ----------

    <Fact>
    Public Sub MemberManagesProducts()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim name = Unique("P")
        ' Isprice "1" is what puts the product on the price page checked below.
        Dim id = AddProduct(site, name, "1")
        Assert.Contains(name, site.GetPage("/user/User_products_edit.aspx?Id=" & id))
        Assert.Contains("修改成功", SaveProduct(site, id, name & "x", "1"))
        Assert.Contains(name & "x", site.GetPage("/user/User_products_price.aspx"))
        ' User_products_action picks its operation from Action. In this test 2 withdraws, 1
        ' republishes, 6 answers with a settings success, 3 deletes, and 0 is rejected as a bad
        ' parameter.
        Assert.Contains("撤回", site.GetPage("/user/User_products_action.aspx?Action=2&Id=" & id))
        Assert.Contains("已撤下", site.GetPage("/user/User_products_list.aspx"))
        Assert.Contains("发布成功", site.GetPage("/user/User_products_action.aspx?Action=1&Id=" & id))
        Assert.Contains("设置成功", site.GetPage("/user/User_products_action.aspx?Action=6&Id=" & id))
        ' Info_P_Add turns the product into a trade lead, which then appears in the lead list
        ' under the name with "i" appended.
        Assert.Contains("成功发布", site.PostFrom("/user/Info_P_Add.aspx?Id=" & id, "send", "isok", "I_BigClassId", "1", "I_SmallClassId", "1",
            "I_ThreeClassId", "0", "I_Type", "1", "I_title", name & "i", "I_Keyword", name, "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30",
            "I_specification", "", "I_CountNumber", "", "I_packageexplain", "", "I_price", "9", "I_Pic", "", "I_smallPic", "", "I_explain", ""))
        Assert.Contains(name & "i", site.GetPage("/user/User_info_list.aspx"))
        ' at the quota (5 for a free member) a product is still edited, but no new one is added
        For i = 2 To 5 : SaveProduct(site, "", Unique("Q"), "1") : Next
        Assert.Contains(name & "x", site.GetPage("/user/User_products_edit.aspx?Id=" & id))
        ' An empty Id asks for a new product, so at the quota the edit page answers with the limit
        ' message.
        Assert.Contains("产品已达到", site.GetPage("/user/User_products_edit.aspx?Id="))
        Assert.Contains("删除成功", site.GetPage("/user/User_products_action.aspx?Action=3&Id=" & id))
        ' Checked after the delete, the list no longer contains the name.
        Assert.DoesNotContain(name, site.GetPage("/user/User_products_list.aspx"))
        Assert.Contains("参数错误", site.GetPage("/user/User_products_action.aspx?Action=0"))
    End Sub

    <Fact>
    Public Sub MemberManagesProductSeries()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        ' Adds a series; its id is then taken from the first edit link on the series page, which
        ' holds only this one.
        Assert.Contains("添加成功", site.PostFrom("/user/User_products_AddClass.aspx", "send", "isok", "MC_Name", "Series One", "MC_Explain", "first"))
        Dim id = Regex.Match(site.GetPage("/user/User_products_Class.aspx"), "User_products_EditClass.aspx\?Id=(\d+)").Groups(1).Value
        Assert.Contains("Series One", site.GetPage("/user/User_products_EditClass.aspx?Id=" & id))
        ' The id is sent in the query and again as the theId form field.
        Assert.Contains("修改成功", site.PostFrom("/user/User_products_EditClass.aspx?Id=" & id, "send", "isok", "theId", id, "MC_Name", "Series Two", "MC_Explain", "x"))
        ' Action=4 with the series id answers with a page containing a cell with 2.
        Assert.Contains("<td>2</td>", site.GetPage("/user/User_products_action.aspx?Action=4&Id=" & id))
        Dim name = Unique("P")
        ' The product is saved with Isprice "0" and with P_MyClassID set to the series id.
        AddProduct(site, name, "0", id)
        ' The C query parameter filters the product list to one series, and the new product
        ' appears under it.
        Assert.Contains(name, site.GetPage("/user/User_products_list.aspx?C=" & id))
        ' Action=5 deletes the series, and afterwards the series page no longer shows it.
        Assert.Contains("分类删除成功", site.GetPage("/user/User_products_action.aspx?Action=5&Id=" & id))
        Assert.DoesNotContain("Series Two", site.GetPage("/user/User_products_Class.aspx"))
    End Sub

    <Fact>
    Public Sub MemberSetsProductPasswordAndCleansPictureLibrary()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Assert.Contains("密码设置成功", site.PostFrom("/user/User_products_Password.aspx", "send", "isok", "M_safepwd", "secret7"))
        ' The password page shows the saved value back in its input.
        Assert.Contains("value=""secret7""", site.GetPage("/user/User_products_Password.aspx"))
        ' Uploading a picture with the product field names stores it in the member's picture
        ' library.
        site.PostBack("/upload/imageShowload.aspx?imgvalue=P_Pic&imgsmall=P_smallPic", "btnUpload", {}, "file1", "pic.png", Png())
        Dim photos = site.GetPage("/user/User_products_photo.aspx")
        ' The picture's id is read from the first id checkbox on the library page.
        Dim picId = Regex.Match(photos, "name=""id"" value=""(\d+)""").Groups(1).Value
        ' TotallyDel removes the posted ids and reports the count, here 1.
        Assert.Contains("删除了 (1) 张图片", site.PostFrom("/user/User_products_photo.aspx?send=TotallyDel", "id", picId))
        ' No id checkbox remains, so the library held only that one picture.
        Assert.DoesNotContain("name=""id""", site.GetPage("/user/User_products_photo.aspx"))
    End Sub

    <Fact>
    Public Sub ProductQuotaFollowsMembershipLevel()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        ' The product quota is read from the price page's "at most N products" text.
        Dim quota = CInt(Regex.Match(site.GetPage("/user/User_products_price.aspx"), "最多可发布 (\d+) 个产品").Groups(1).Value)
        For i = 1 To quota
            ' An empty id makes each SaveProduct call add a new product rather than edit one.
            SaveProduct(site, "", "Q" & i, "0")
        Next
        ' At the quota the product list itself shows the limit message.
        Assert.Contains("产品已达到", site.GetPage("/user/User_products_list.aspx"))
    End Sub

    ' ---------- orders, inbox, appraisals ----------

    <Fact>
    Public Sub SellerHandlesReceivedOrder()
        Dim seller = New Site()
        seller.AsMember(RegisterMember(seller))
        Dim product = AddProduct(seller, Unique("P"), "1")
        ' The buyer is a separate Site that never signs in.
        Dim buyer = New Site()
        ' The send post below carries no product id, so the order is tied to the product through
        ' this earlier visit on the same Site.
        buyer.GetPage("/Shopping/ShoppingForm.aspx?id=" & product)
        ' A short random suffix makes the buyer name unique, so the seller's order list can be
        ' searched for it.
        Dim buyerName = "Buyer" & Guid.NewGuid().ToString("N").Substring(0, 6)
        buyer.Post("/Shopping/send.aspx", "company", "BuyCo", "name", buyerName, "Tel", "010-1", "email", "buyer@example.com", "to", "",
                   "M_Adder", "Road 3", "NeedInvoice", "0", "ZipCode", "100000", "M_Combined", "139", "InvoiceContent", "", "body", "please ship")
        Dim list = seller.GetPage("/user/User_products_order.aspx")
        Assert.Contains(buyerName, list)
        ' The order id is taken from the first detail link, and the seller has received only this
        ' one order.
        Dim id = Regex.Match(list, "User_Order_Detail.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("please ship", seller.GetPage("/user/User_Order_Detail.aspx?id=" & id))
        ' Ordertype 2 marks the order finished, and the list then shows it as completed.
        Assert.Contains("订单修改成功", seller.PostFrom("/user/User_Order_Detail.aspx?id=" & id, "send", "isok", "Id", id, "Ordertype", "2"))
        Assert.Contains("已完成", seller.GetPage("/user/User_products_order.aspx"))
    End Sub

    <Fact>
    Public Sub MemberReadsMessagesWithAttachments()
        Dim receiver = New Site()
        ' The receiver registers but is not signed in until the message has been sent.
        Dim receiverId = RegisterMember(receiver)
        Dim sender = New Site()
        sender.AsMember(RegisterMember(sender))
        Dim title = Unique("T")
        ' PostBack sends the recipient id, title and body as the field array and attaches a text
        ' file as fileA.
        Dim sent = sender.PostBack("/user/User_guest_Send.aspx", "Submit",
            {"M_AcknowledgmentUserid", receiverId, "M_Title", title, "M_Info", "Let us trade"}, "fileA", "note.txt", Encoding.ASCII.GetBytes("attached text"))
        Assert.Contains("留言已成功发送", sent)
        receiver.AsMember(receiverId)
        Dim inbox = receiver.GetPage("/user/User_guest_company.aspx")
        Assert.Contains(title, inbox)
        ' The unread count is exactly 1 because the receiver is a new member with no other
        ' messages.
        Assert.Contains("未读留言 1 条", inbox)
        Dim id = Regex.Match(inbox, "User_guest_detail.aspx\?id=(\d+)").Groups(1).Value
        Dim detail = receiver.GetPage("/user/User_guest_detail.aspx?id=" & id)
        Assert.Contains("Let us trade", detail)
        ' The attachment link is found by its link text note.txt; its href is a path under Msg/,
        ' relative to /user/.
        Dim file = Regex.Match(detail, "href=""(Msg/[^""]+)""[^>]*>note.txt<").Groups(1).Value
        ' Fetching that path returns the attached bytes exactly as sent.
        Assert.Equal("attached text", receiver.GetPage("/user/" & file))
        ' send=2 deletes the posted message ids and reports how many were removed.
        Assert.Contains("共删除了 1 条留言", receiver.PostFrom("/user/User_guest_action.aspx?send=2", "id", id))
        Assert.DoesNotContain(title, receiver.GetPage("/user/User_guest_company.aspx"))
    End Sub

    <Fact>
    Public Sub MessageToUnknownMemberIsNotStored()
        Dim sender = New Site()
        sender.AsMember(RegisterMember(sender))
        ' The recipient is an id that was never registered.
        Dim html = sender.PostBack("/user/User_guest_Send.aspx", "Submit", {"M_AcknowledgmentUserid", "nobody" & Guid.NewGuid().ToString("N"), "M_Title", "t", "M_Info", "i"})
        ' Only the absence of the success text is asserted, so the test passes whatever refusal
        ' the page gives.
        Assert.DoesNotContain("留言已成功发送", html)
    End Sub

    <Fact>
    Public Sub MemberReadsInquiriesReceived()
        Dim seller = New Site()
        Dim sellerId = RegisterMember(seller)
        seller.AsMember(sellerId)
        Dim title = Unique("L")
        PublishInfo(seller, title, "")
        Dim visitor = New Site()
        ' An anonymous visitor posts an inquiry about the lead. puid names the seller and id names
        ' the lead, both taken from the seller's side.
        visitor.PostFrom("/Info/send_msg.aspx", "to", sellerId & "@example.com", "toname", "Tester", "fromname", "Visitor", "M_tel", "010-2",
                 "M_adder", "Road 4", "title", title, "id", InfoId(seller, title), "puid", sellerId, "M_userid", "", "object", "price please", "from", "v@example.com")
        ' type=1 selects the list of inquiries received, and the inquiry text appears in it.
        Dim html = seller.GetPage("/user/User_guest_xunjia.aspx?type=1")
        Assert.Contains("price please", html)
        ' The inquiry's id is read from the first id checkbox on the page.
        Dim id = Regex.Match(html, "name=""id"" value=""(\d+)""").Groups(1).Value
        ' send=3 deletes inquiries, in the same way send=2 deletes messages.
        Assert.Contains("共删除了 1 条", seller.PostFrom("/user/User_guest_action.aspx?send=3", "id", id))
        Assert.DoesNotContain("price please", seller.GetPage("/user/User_guest_xunjia.aspx?type=1"))
    End Sub

    <Fact>
    Public Sub MemberReadsAppraisalsReceived()
        Dim seller = New Site()
        Dim sellerId = RegisterMember(seller)
        seller.AsMember(sellerId)
        ' The seller's public company id is read from the company/detail link on the profile form.
        Dim cid = Regex.Match(seller.GetPage("/user/user_company_modi.aspx"), "Company/detail.aspx\?Id=(\d+)").Groups(1).Value
        Dim text = Unique("A")
        ' An anonymous Site adds the appraisal with a GET whose query carries the rating, author,
        ' text and the seller's user id. The text goes into the URL without encoding.
        Call New Site().GetPage("/Company/detail.aspx?Id=" & cid & "&action=add&A_appraise=1&A_man=Visitor&A_content=" & text & "&struserid=" & sellerId)
        Dim html = seller.GetPage("/user/User_appraise_list.aspx")
        Assert.Contains(text, html)
        ' The rating of 1 is counted under good appraisals, and the count is 1 for a new seller.
        Assert.Contains("好评 1", html)
        ' The delete link is matched with &amp; because the ampersand is HTML-encoded in the page.
        Dim id = Regex.Match(html, "send=Del&amp;Id=(\d+)").Groups(1).Value
        ' The delete is a GET whose answer is the list itself, already without the appraisal.
        Assert.DoesNotContain(text, seller.GetPage("/user/User_appraise_list.aspx?send=Del&Id=" & id))
    End Sub

    ' ---------- helpers ----------

    Friend Shared Function PublishInfo(ByVal site As Site, ByVal title As String, ByVal pic As String) As String
        ' Posts a type-1 lead with keywords steel and pipe and returns the reply page. When pic is
        ' empty both picture fields are empty; otherwise the small picture is taken as small/ plus
        ' the file name, the same layout the upload page uses.
        Return site.PostFrom("/user/user_info_add.aspx", "send", "isok", "company", "Co", "I_Type", "1", "I_title", title, "s1", "1", "s2", "1",
            "I_Keyword", "steel", "I_KeywordB", "pipe", "I_KeywordC", "", "I_JzTime", "30", "I_specification", "", "I_CountNumber", "",
            "I_packageexplain", "", "I_Pic", pic, "I_smallPic", If(pic = "", "", "small/" & pic), "I_explain", "details")
    End Function

    Friend Shared Function InfoId(ByVal site As Site, ByVal title As String) As String
        ' Matches the edit link whose HTML-encoded query is followed by the link text starting
        ' with title, and returns its Id, or "" when there is no match. The title goes into the
        ' pattern as is, and the text is not required to end after it.
        Return Regex.Match(site.GetPage("/user/User_info_list.aspx"), "user_info_Edit.aspx\?Id=(\d+)&amp;page=[^""]*"">" & title).Groups(1).Value
    End Function

    Friend Shared Function AddProduct(ByVal site As Site, ByVal name As String, ByVal isprice As String, Optional ByVal series As String = "0") As String
        ' Saves with an empty id so the product is created, then looks it up in the list.
        SaveProduct(site, "", name, isprice, series)
        ' Trailing "<" makes the name match the whole link text, so a longer name sharing this
        ' prefix is not picked. The result is "" when the product was not added.
        Return Regex.Match(site.GetPage("/user/User_products_list.aspx"), "User_products_edit.aspx\?Id=(\d+)&amp;page=[^""]*"">" & name & "<").Groups(1).Value
    End Function

    Private Shared Function SaveProduct(ByVal site As Site, ByVal id As String, ByVal name As String, ByVal isprice As String, Optional ByVal series As String = "0") As String
        ' The id goes both into the query and into the ID field. Empty adds a product, and an
        ' existing id edits it. The reply page is returned so callers can check the success or
        ' limit text.
        Return site.PostFrom("/user/User_products_edit.aspx?Id=" & id, "send", "isok", "ID", id, "page", "", "P_M_Habitus", "3", "StrM_email", "",
            "P_name", name, "P_pattern", "X1", "P_from", "CN", "s1", "1", "s2", "1", "P_MyClassID", series, "P_Keyword", name, "P_KeywordB", "",
            "P_KeywordC", "", "P_price", "10", "P_danwei", "pcs", "P_type", "0", "Isprice", isprice, "P_Pic", "", "P_smallPic", "", "P_Explain", "nice")
    End Function
End Class
