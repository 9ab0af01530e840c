Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Member centre, part 1: sign-up, sign-in, account, trade leads, products, orders, inbox, appraisals.</summary>
Public Class MemberCentreTests
    ''' <summary>The password RegisterMember gives every member.</summary>
    Public Const Password As String = "pass1234"

    ''' <summary>Registers a new free member (unique id) through user/rega.aspx and returns its user id.
    ''' Sign in with <c>site.AsMember(id)</c> or, through the login page, with <see cref="Password" />.</summary>
    Public Shared Function RegisterMember(ByVal site As Site) As String
        Dim userid = "m" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Dim html = site.Post("/user/rega.aspx?action=send", "send", "reg", "M_Habitus", "3",
            "J_z_Z_LoginId", userid, "J_z_Z_Md5Password", Password, "J_z_Z_Company", "Company " & userid,
            "J_z_Z_Email", userid & "@example.com", "J_z_Z_FirstName", "Tester", "J_z_Z_Title", "先生",
            "J_z_Z_PhoneCountry", "86", "J_z_Z_PhoneArea", "10", "J_z_Z_PhoneNumber", "12345678",
            "J_z_Z_FaxCountry", "86", "J_z_Z_FaxArea", "10", "J_z_Z_FaxNumber", "87654321", "J_z_Z_MobileNo", "13900000000",
            "CountryListCN", "中国", "provinceCN", "北京", "capitalCN", "北京", "cityCN", "海淀", "J_z_Z_Address", "Street 1",
            "J_z_Z_JobTitle", "Manager", "J_z_Z_BizType", "Maker", "J_z_Z_CategoryId", "1",
            "J_z_Z_SaleKeywords", "steel", "J_z_Z_BuyKeywords", "iron")
        If Not html.Contains("成功注册") Then Throw New InvalidOperationException("registration failed: " & html)
        Return userid
    End Function

    ' ---------- sign-up and sign-in ----------

    <Fact>
    Public Sub RegisteredMemberUsesTheMemberCentre()
        Dim site = New Site()
        Assert.Contains("name=""J_z_Z_LoginId""", site.GetPage("/user/rega.aspx"))
        Dim id = RegisterMember(site)
        Dim home = site.AsMember(id).GetPage("/user/User_system_main.aspx")
        Assert.Contains(id, home)
        Assert.Contains("免费会员", home)
    End Sub

    <Fact>
    Public Sub DuplicateUserNameIsRefused()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        Dim html = site.Post("/user/rega.aspx?action=send", "send", "reg", "M_Habitus", "3", "J_z_Z_LoginId", id,
                             "J_z_Z_Md5Password", "x", "J_z_Z_Company", "Other " & id, "J_z_Z_Email", "o@example.com")
        Assert.Contains("该会员名已被使用", html)
    End Sub

    <Fact>
    Public Sub MemberSignsInThroughTheLoginPage()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        Assert.Contains("name=""UserPWD""", site.GetPage("/user/index.aspx"))
        Dim html = Login(site, id, Password)
        Assert.Contains("User_system_Left.aspx", html)
        Assert.Contains("User_system_main.aspx", html)
        Assert.Contains("User_system_index.aspx", Location(site, "/user/index.aspx"))
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAtLogin()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        Assert.Contains("密码不正确", Login(site, id, "wrong"))
        Assert.Contains("用户名不正确", Login(site, "nobody" & id, Password))
    End Sub

    <Fact>
    Public Sub MemberCentreFrameHomeLimitMessageAndSignOut()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        site.AsMember(id)
        Assert.Contains("jumpurl-target.aspx", site.GetPage("/user/User_system_index.aspx?jumpurl=jumpurl-target.aspx"))
        Dim left = site.GetPage("/user/User_system_Left.aspx")
        Assert.Contains("免费会员", left)
        Assert.Contains("user_info_add.aspx", left)
        Assert.Contains("欢迎您，" & id, site.GetPage("/user/User_system_main.aspx"))
        Assert.Contains("产品已达到", site.GetPage("/user/User_system_error.aspx?Action=Products"))
        site.GetPage("/user/User_system_exit.aspx")
        Assert.Contains("name=""UserPWD""", site.GetPage("/user/User_system_main.aspx"))
    End Sub

    ' ---------- account ----------

    <Fact>
    Public Sub MemberEditsProfileAndEmail()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim form = site.GetPage("/user/user_company_modi.aspx")
        Assert.Contains("name=""C_ProductssClas2""", form)
        Dim html = PostFrom(site, "/user/user_company_modi.aspx", "send", "mod", "Strpower", "3", "M_Name", "Wang",
            "M_Email", "w@example.com", "M_Tel", "86", "M_TelB", "21", "M_TelC", "5550000", "country1", "中国", "province", "上海",
            "city", "上海", "M_Adder", "Road 2", "M_Zipcode", "200000", "M_Fax", "86-21-5551111", "M_Combined", "13811112222",
            "C_Name", "Renamed " & Guid.NewGuid().ToString("N").Substring(0, 8), "C_Cy", "上海", "C_Mode", "Maker",
            "C_ProductssClas2", "0|0", "C_PurveyProducts", "pipes", "C_BuyProducts", "ore", "C_PeopleCount", "50",
            "C_Turnover", "1M", "C_CEO", "Wang", "C_CreateTimeY", "2001", "C_CreateTimeM", "5", "C_CreateTimeD", "9",
            "C_Certificate", "ISO", "C_RegFund", "1M", "C_logo", "", "C_Url", "example.com", "C_jobs", "CEO", "C_oem", "否",
            "C_output", "100", "C_output1", "t", "C_area", "1000", "C_workshop", "", "C_Info", "About us")
        Assert.Contains("信息修改成功", html)
        Dim home = site.GetPage("/user/User_system_main.aspx")
        Assert.Contains("200000", home)
        Assert.Contains("86-21-5551111", home)
        Assert.Contains("邮件成功", PostFrom(site, "/user/user_company_mail.aspx", "send", "mod", "M_Email", "new@example.com"))
        Assert.Contains("new@example.com", site.GetPage("/user/user_company_mail.aspx"))
    End Sub

    <Fact>
    Public Sub MemberChangesPasswordOnlyWithTheOldOne()
        Dim site = New Site()
        Dim id = RegisterMember(site)
        site.AsMember(id)
        Assert.DoesNotContain("密码修改成功", PostFrom(site, "/user/User_company_pass.aspx", "send", "mod", "OldM_Password", "bad", "M_Password", "other"))
        Assert.Contains("密码修改成功", PostFrom(site, "/user/User_company_pass.aspx", "send", "mod", "OldM_Password", Password, "M_Password", "newpass9"))
        Assert.Contains("User_system_Left.aspx", Login(New Site(), id, "newpass9"))
    End Sub

    <Fact>
    Public Sub MemberManagesPaymentAccounts()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        PostFrom(site, "/user/User_company_pay.aspx?Action=SaveAdd", "banktitle", "Bank One", "bankname", "ICBC", "Banktype", "card", "banknumber", "6222001", "istrue", "1")
        Dim list = PostFrom(site, "/user/User_company_pay.aspx?Action=SaveAdd", "banktitle", "Bank Two", "bankname", "BOC", "Banktype", "card", "banknumber", "6222002")
        Assert.Contains("Bank One", list)
        Dim second = Regex.Match(list, "User_company_payedit.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("设置成功", site.GetPage("/user/User_company_pay.aspx?Action=SetTrue&ID=" & second))
        Assert.Contains("6222002", site.GetPage("/user/User_company_payedit.aspx?id=" & second))
        list = PostFrom(site, "/user/User_company_payedit.aspx?Action=SaveAdd&id=" & second, "banktitle", "Bank Renamed", "bankname", "BOC", "Banktype", "card", "banknumber", "6222003")
        Assert.Contains("Bank Renamed", list)
        Assert.Contains("删除成功", site.GetPage("/user/User_company_pay.aspx?Action=delbank&id=" & second))
        Assert.DoesNotContain("Bank Renamed", site.GetPage("/user/User_company_pay.aspx"))
    End Sub

    <Fact>
    Public Sub MemberEditsStarEntry()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Assert.Contains("信息修改成功", PostFrom(site, "/user/User_company_star.aspx", "send", "mod", "name", "Star Person", "post", "CEO", "picture", "", "content", "Founder story"))
        Dim html = site.GetPage("/user/User_company_star.aspx")
        Assert.Contains("Star Person", html)
        Assert.Contains("未审核", html)
    End Sub

    <Fact>
    Public Sub MemberAppliesForPaidMembership()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Assert.Contains("name=""companyName""", site.GetPage("/user/User_system_updata.aspx"))
        Assert.Contains("申请表单已提交成功", PostFrom(site, "/user/User_system_updata.aspx", "Strsend", "isok", "type", "6", "firstName", "Li",
            "sex", "先生", "companyName", "Co", "jobTitle", "CEO", "phoneCountry", "86", "phoneArea", "10", "phoneNumber", "1", "mobileNo", "139", "Email", "a@example.com"))
    End Sub

    ' ---------- trade leads ----------

    <Fact>
    Public Sub MemberPublishesTradeLeadWithPicture()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim upload = PostBack(site, "/upload/imageShowload.aspx?imgvalue=I_Pic&imgsmall=I_smallPic", "btnUpload", {}, "file1", "pic.png", Png())
        Dim file = Regex.Match(upload, "FileName=([^&""]+\.png)").Groups(1).Value
        Assert.NotEqual("", file)
        Assert.Contains("parent.I_Pic.value='" & file & "'", site.GetPage("/upload/imageShowload.aspx?imgvalue=I_Pic&imgsmall=I_smallPic&FileName=" & file & "&FileName_small=small/" & file))
        Dim title = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Assert.Contains("成功发布", PublishInfo(site, title, file))
        Assert.Contains(title & "(图)", site.GetPage("/user/User_info_list.aspx"))
        Assert.Contains(file, site.GetPage("/user/OpenMyPic.aspx"))
    End Sub

    <Fact>
    Public Sub MemberEditsListsAndActsOnTradeLeads()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim title = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
        PublishInfo(site, title, "")
        Dim id = InfoId(site, title)
        Assert.Contains(title, site.GetPage("/user/user_info_Edit.aspx?Id=" & id))
        Assert.Contains("修改成功", PostFrom(site, "/user/user_info_Edit.aspx?Id=" & id, "send", "isok", "Id", id, "page", "", "company", "Co",
            "I_Type", "2", "I_title", title & "x", "s1", "1", "s2", "1", "I_Keyword", "steel", "I_KeywordB", "", "I_KeywordC", "",
            "I_specification", "", "I_CountNumber", "", "I_packageexplain", "", "I_Pic", "", "I_smallPic", "", "I_pic2", "", "I_smallpic2", "",
            "I_pic3", "", "I_smallpic3", "", "I_explain", "edited"))
        Assert.Contains(title & "x", site.GetPage("/user/User_info_list.aspx"))
        Assert.Contains("已撤下", site.GetPage("/user/User_Info_action.aspx?S=3&Id=" & id))
        Assert.Contains("重发成功", site.GetPage("/user/User_Info_action.aspx?S=2&Id=" & id))
        Assert.Contains("/Info/search.aspx?keyword=steel&I_type=1", Location(site, "/user/User_Info_matching.aspx?ID=" & id))
        Assert.Contains("删除成功", site.GetPage("/user/User_Info_action.aspx?S=1&Id=" & id))
        Assert.DoesNotContain(title, site.GetPage("/user/User_info_list.aspx"))
    End Sub

    <Fact>
    Public Sub FreeMemberCannotRecommendTradeLeads()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim title = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
        PublishInfo(site, title, "")
        Assert.Contains("您只能推荐0条信息", site.GetPage("/user/User_info_paixu.aspx?action=paixu&scid=1&id=" & InfoId(site, title)))
    End Sub

    <Fact>
    Public Sub TradeLeadQuotaFollowsMembershipLevel()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim quota = CInt(Regex.Match(site.GetPage("/user/User_info_list.aspx"), "您可以发布 (\d+) 条").Groups(1).Value)
        For i = 1 To quota
            PublishInfo(site, "Q" & i, "")
        Next
        Assert.Contains("供求商机已达到", site.GetPage("/user/user_info_add.aspx"))
    End Sub

    ' ---------- products and series ----------

    <Fact>
    Public Sub MemberManagesProducts()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim name = "P" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim id = AddProduct(site, name, "1")
        Assert.Contains(name, site.GetPage("/user/User_products_edit.aspx?Id=" & id))
        Assert.Contains("修改成功", SaveProduct(site, id, name & "x", "1"))
        Assert.Contains(name & "x", site.GetPage("/user/User_products_price.aspx"))
        Assert.Contains("撤回", site.GetPage("/user/User_products_action.aspx?Action=2&Id=" & id))
        Assert.Contains("已撤下", site.GetPage("/user/User_products_list.aspx"))
        Assert.Contains("发布成功", site.GetPage("/user/User_products_action.aspx?Action=1&Id=" & id))
        Assert.Contains("设置成功", site.GetPage("/user/User_products_action.aspx?Action=6&Id=" & id))
        Assert.Contains("成功发布", PostFrom(site, "/user/Info_P_Add.aspx?Id=" & id, "send", "isok", "I_BigClassId", "1", "I_SmallClassId", "1",
            "I_ThreeClassId", "0", "I_Type", "1", "I_title", name & "i", "I_Keyword", name, "I_KeywordB", "", "I_KeywordC", "", "I_JzTime", "30",
            "I_specification", "", "I_CountNumber", "", "I_packageexplain", "", "I_price", "9", "I_Pic", "", "I_smallPic", "", "I_explain", ""))
        Assert.Contains(name & "i", site.GetPage("/user/User_info_list.aspx"))
        Assert.Contains("删除成功", site.GetPage("/user/User_products_action.aspx?Action=3&Id=" & id))
        Assert.DoesNotContain(name, site.GetPage("/user/User_products_list.aspx"))
        Assert.Contains("参数错误", site.GetPage("/user/User_products_action.aspx?Action=0"))
    End Sub

    <Fact>
    Public Sub MemberManagesProductSeries()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Assert.Contains("添加成功", PostFrom(site, "/user/User_products_AddClass.aspx", "send", "isok", "MC_Name", "Series One", "MC_Explain", "first"))
        Dim id = Regex.Match(site.GetPage("/user/User_products_Class.aspx"), "User_products_EditClass.aspx\?Id=(\d+)").Groups(1).Value
        Assert.Contains("Series One", site.GetPage("/user/User_products_EditClass.aspx?Id=" & id))
        Assert.Contains("修改成功", PostFrom(site, "/user/User_products_EditClass.aspx?Id=" & id, "send", "isok", "theId", id, "MC_Name", "Series Two", "MC_Explain", "x"))
        Assert.Contains("<td>2</td>", site.GetPage("/user/User_products_action.aspx?Action=4&Id=" & id))
        Dim name = "P" & Guid.NewGuid().ToString("N").Substring(0, 8)
        AddProduct(site, name, "0", id)
        Assert.Contains(name, site.GetPage("/user/User_products_list.aspx?C=" & id))
        Assert.Contains("分类删除成功", site.GetPage("/user/User_products_action.aspx?Action=5&Id=" & id))
        Assert.DoesNotContain("Series Two", site.GetPage("/user/User_products_Class.aspx"))
    End Sub

    <Fact>
    Public Sub MemberSetsProductPasswordAndCleansPictureLibrary()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Assert.Contains("密码设置成功", PostFrom(site, "/user/User_products_Password.aspx", "send", "isok", "M_safepwd", "secret7"))
        Assert.Contains("value=""secret7""", site.GetPage("/user/User_products_Password.aspx"))
        PostBack(site, "/upload/imageShowload.aspx?imgvalue=P_Pic&imgsmall=P_smallPic", "btnUpload", {}, "file1", "pic.png", Png())
        Dim photos = site.GetPage("/user/User_products_photo.aspx")
        Dim picId = Regex.Match(photos, "name=""id"" value=""(\d+)""").Groups(1).Value
        Assert.Contains("删除了 (1) 张图片", PostFrom(site, "/user/User_products_photo.aspx?send=TotallyDel", "id", picId))
        Assert.DoesNotContain("name=""id""", site.GetPage("/user/User_products_photo.aspx"))
    End Sub

    <Fact>
    Public Sub ProductQuotaFollowsMembershipLevel()
        Dim site = New Site()
        site.AsMember(RegisterMember(site))
        Dim quota = CInt(Regex.Match(site.GetPage("/user/User_products_price.aspx"), "最多可发布 (\d+) 个产品").Groups(1).Value)
        For i = 1 To quota
            SaveProduct(site, "", "Q" & i, "0")
        Next
        Assert.Contains("产品已达到", site.GetPage("/user/User_products_list.aspx"))
    End Sub

    ' ---------- orders, inbox, appraisals ----------

    <Fact>
    Public Sub SellerHandlesReceivedOrder()
        Dim seller = New Site()
        seller.AsMember(RegisterMember(seller))
        Dim product = AddProduct(seller, "P" & Guid.NewGuid().ToString("N").Substring(0, 8), "1")
        Dim buyer = New Site()
        buyer.GetPage("/Shopping/ShoppingForm.aspx?id=" & product)
        Dim buyerName = "Buyer" & Guid.NewGuid().ToString("N").Substring(0, 6)
        buyer.Post("/Shopping/send.aspx", "company", "BuyCo", "name", buyerName, "Tel", "010-1", "email", "buyer@example.com", "to", "",
                   "M_Adder", "Road 3", "NeedInvoice", "0", "ZipCode", "100000", "M_Combined", "139", "InvoiceContent", "", "body", "please ship")
        Dim list = seller.GetPage("/user/User_products_order.aspx")
        Assert.Contains(buyerName, list)
        Dim id = Regex.Match(list, "User_Order_Detail.aspx\?id=(\d+)").Groups(1).Value
        Assert.Contains("please ship", seller.GetPage("/user/User_Order_Detail.aspx?id=" & id))
        Assert.Contains("订单修改成功", PostFrom(seller, "/user/User_Order_Detail.aspx?id=" & id, "send", "isok", "Id", id, "Ordertype", "2"))
        Assert.Contains("已完成", seller.GetPage("/user/User_products_order.aspx"))
    End Sub

    <Fact>
    Public Sub MemberReadsMessagesWithAttachments()
        Dim receiver = New Site()
        Dim receiverId = RegisterMember(receiver)
        Dim sender = New Site()
        sender.AsMember(RegisterMember(sender))
        Dim title = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim sent = PostBack(sender, "/user/User_guest_Send.aspx", "Submit",
            {"M_AcknowledgmentUserid", receiverId, "M_Title", title, "M_Info", "Let us trade"}, "fileA", "note.txt", Encoding.ASCII.GetBytes("attached text"))
        Assert.Contains("留言已成功发送", sent)
        receiver.AsMember(receiverId)
        Dim inbox = receiver.GetPage("/user/User_guest_company.aspx")
        Assert.Contains(title, inbox)
        Assert.Contains("未读留言 1 条", inbox)
        Dim id = Regex.Match(inbox, "User_guest_detail.aspx\?id=(\d+)").Groups(1).Value
        Dim detail = receiver.GetPage("/user/User_guest_detail.aspx?id=" & id)
        Assert.Contains("Let us trade", detail)
        Dim file = Regex.Match(detail, "href=""(Msg/[^""]+)""[^>]*>note.txt<").Groups(1).Value
        Assert.Equal("attached text", receiver.GetPage("/user/" & file))
        Assert.Contains("共删除了 1 条留言", PostFrom(receiver, "/user/User_guest_action.aspx?send=2", "id", id))
        Assert.DoesNotContain(title, receiver.GetPage("/user/User_guest_company.aspx"))
    End Sub

    <Fact>
    Public Sub MessageToUnknownMemberIsNotStored()
        Dim sender = New Site()
        sender.AsMember(RegisterMember(sender))
        Dim html = PostBack(sender, "/user/User_guest_Send.aspx", "Submit", {"M_AcknowledgmentUserid", "nobody" & Guid.NewGuid().ToString("N"), "M_Title", "t", "M_Info", "i"}, Nothing, Nothing, Nothing)
        Assert.DoesNotContain("留言已成功发送", html)
    End Sub

    <Fact>
    Public Sub MemberReadsInquiriesReceived()
        Dim seller = New Site()
        Dim sellerId = RegisterMember(seller)
        seller.AsMember(sellerId)
        Dim title = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
        PublishInfo(seller, title, "")
        Dim visitor = New Site()
        PostFrom(visitor, "/Info/send_msg.aspx", "to", sellerId & "@example.com", "toname", "Tester", "fromname", "Visitor", "M_tel", "010-2",
                 "M_adder", "Road 4", "title", title, "id", InfoId(seller, title), "puid", sellerId, "M_userid", "", "object", "price please", "from", "v@example.com")
        Dim html = seller.GetPage("/user/User_guest_xunjia.aspx?type=1")
        Assert.Contains("price please", html)
        Dim id = Regex.Match(html, "name=""id"" value=""(\d+)""").Groups(1).Value
        Assert.Contains("共删除了 1 条", PostFrom(seller, "/user/User_guest_action.aspx?send=3", "id", id))
        Assert.DoesNotContain("price please", seller.GetPage("/user/User_guest_xunjia.aspx?type=1"))
    End Sub

    <Fact>
    Public Sub MemberReadsAppraisalsReceived()
        Dim seller = New Site()
        Dim sellerId = RegisterMember(seller)
        seller.AsMember(sellerId)
        Dim cid = Regex.Match(seller.GetPage("/user/user_company_modi.aspx"), "Company/detail.aspx\?Id=(\d+)").Groups(1).Value
        Dim text = "A" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Call New Site().GetPage("/Company/detail.aspx?Id=" & cid & "&action=add&A_appraise=1&A_man=Visitor&A_content=" & text & "&struserid=" & sellerId)
        Dim html = seller.GetPage("/user/User_appraise_list.aspx")
        Assert.Contains(text, html)
        Assert.Contains("好评 1", html)
        Dim id = Regex.Match(html, "send=Del&amp;Id=(\d+)").Groups(1).Value
        Assert.DoesNotContain(text, seller.GetPage("/user/User_appraise_list.aspx?send=Del&Id=" & id))
    End Sub

    ' ---------- helpers ----------

    Private Shared Function PublishInfo(ByVal site As Site, ByVal title As String, ByVal pic As String) As String
        Return PostFrom(site, "/user/user_info_add.aspx", "send", "isok", "company", "Co", "I_Type", "1", "I_title", title, "s1", "1", "s2", "1",
            "I_Keyword", "steel", "I_KeywordB", "pipe", "I_KeywordC", "", "I_JzTime", "30", "I_specification", "", "I_CountNumber", "",
            "I_packageexplain", "", "I_Pic", pic, "I_smallPic", If(pic = "", "", "small/" & pic), "I_explain", "details")
    End Function

    Private Shared Function InfoId(ByVal site As Site, ByVal title As String) As String
        Return Regex.Match(site.GetPage("/user/User_info_list.aspx"), "user_info_Edit.aspx\?Id=(\d+)&amp;page=[^""]*"">" & title).Groups(1).Value
    End Function

    Private Shared Function AddProduct(ByVal site As Site, ByVal name As String, ByVal isprice As String, Optional ByVal series As String = "0") As String
        SaveProduct(site, "", name, isprice, series)
        Return Regex.Match(site.GetPage("/user/User_products_list.aspx"), "User_products_edit.aspx\?Id=(\d+)&amp;page=[^""]*"">" & name & "<").Groups(1).Value
    End Function

    Private Shared Function SaveProduct(ByVal site As Site, ByVal id As String, ByVal name As String, ByVal isprice As String, Optional ByVal series As String = "0") As String
        Return PostFrom(site, "/user/User_products_edit.aspx?Id=" & id, "send", "isok", "ID", id, "page", "", "P_M_Habitus", "3", "StrM_email", "",
            "P_name", name, "P_pattern", "X1", "P_from", "CN", "s1", "1", "s2", "1", "P_MyClassID", series, "P_Keyword", name, "P_KeywordB", "",
            "P_KeywordC", "", "P_price", "10", "P_danwei", "pcs", "P_type", "0", "Isprice", isprice, "P_Pic", "", "P_smallPic", "", "P_Explain", "nice")
    End Function

    ''' <summary>Signs in through user/login.aspx as a browser does: the captcha image fills the session first.</summary>
    Private Shared Function Login(ByVal site As Site, ByVal userid As String, ByVal password As String) As String
        site.GetPage("/Include/GetCode.aspx")
        Return PostFrom(site, "/user/login.aspx", "send", "login", "B_code", "false", "Userid", userid, "UserPWD", password, "url", "")
    End Function

    ''' <summary>Posts a form from a page of the site (the Referer a browser sends; some pages refuse outside posts).</summary>
    Private Shared Function PostFrom(ByVal site As Site, ByVal path As String, ByVal ParamArray fields As String()) As String
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        For i = 0 To fields.Length - 1 Step 2
            pairs.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return Send(site, New HttpRequestMessage(HttpMethod.Post, Site.BaseUrl & path) With {.Content = New FormUrlEncodedContent(pairs)}, True)
    End Function

    ''' <summary>Posts an ASP.NET form back (view state of a fresh GET) with one optional file, pressing the given button.</summary>
    Private Shared Function PostBack(ByVal site As Site, ByVal path As String, ByVal button As String, ByVal fields As String(),
                                     ByVal fileField As String, ByVal fileName As String, ByVal fileBytes As Byte()) As String
        Dim page = site.GetPage(path)
        Dim content As New MultipartFormDataContent()
        For Each hidden In {"__VIEWSTATE", "__EVENTVALIDATION"}
            Dim m = Regex.Match(page, "id=""" & hidden & """ value=""([^""]*)""")
            If m.Success Then content.Add(New StringContent(m.Groups(1).Value), hidden)
        Next
        For i = 0 To fields.Length - 1 Step 2
            content.Add(New StringContent(fields(i + 1), Encoding.UTF8), fields(i))
        Next
        If fileField IsNot Nothing Then content.Add(New ByteArrayContent(fileBytes), fileField, fileName)
        content.Add(New StringContent("ok"), button)
        Return Send(site, New HttpRequestMessage(HttpMethod.Post, Site.BaseUrl & path) With {.Content = content}, True)
    End Function

    ''' <summary>The redirect target of a GET (not followed).</summary>
    Private Shared Function Location(ByVal site As Site, ByVal path As String) As String
        Return Send(site, New HttpRequestMessage(HttpMethod.Get, Site.BaseUrl & path), False)
    End Function

    Private Shared Function Send(ByVal site As Site, ByVal request As HttpRequestMessage, ByVal follow As Boolean) As String
        request.Headers.Referrer = New Uri(Site.BaseUrl & "/user/")
        Using client As New HttpClient(New HttpClientHandler With {.CookieContainer = site.Cookies, .AllowAutoRedirect = follow})
            Dim response = client.SendAsync(request).Result
            If Not follow Then Return If(response.Headers.Location Is Nothing, "", response.Headers.Location.ToString())
            Return Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result)
        End Using
    End Function

    ''' <summary>A small valid PNG (20x10, red).</summary>
    Private Shared Function Png() As Byte()
        Return Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAABQAAAAKCAIAAAA7N+mxAAAAFUlEQVR4nGP4z8BANiJf56jmEaMZADFExzl02osRAAAAAElFTkSuQmCC")
    End Function
End Class
