Imports System.Text.RegularExpressions
Imports Xunit
Imports b2b.Tests.Site

''' <summary>
''' Back office: ad slots and placed ads, keyword ads, point prices, homepage slideshow and recommended links, friend
''' links, polls, guestbook, price inquiries, chat messages and job postings (issue 9).
''' </summary>
Public Class AdsAdminTests

    ''' <summary>A registered member who has opened the member centre once (which gives him a points row with 0 points).</summary>
    Private Shared Function MemberWithPoints() As String
        Dim site = New Site()
        Dim id = MemberCentreTests.RegisterMember(site)
        ' The member-centre visit is made only for its side effect; the page content is discarded.
        site.AsMember(id).GetPage("/user/User_system_main.aspx")
        Return id
    End Function

    ''' <summary>Adds an ad slot through Admin_adv_siteadd.aspx and returns its id.</summary>
    Private Shared Function AddSlot(ByVal admin As Site, ByVal name As String) As String
        ' The first option of the type list on the add page is the type used for the slot.
        Dim typeid = Find(admin.GetPage("/Admin/Admin_adv_siteadd.aspx"), "<select name=""typeid""><option value=""(\d+)""")
        ' The slot is created with 30 points, width 468, height 60 and 2 ads shown.
        Assert.Contains("添加成功", admin.Post("/Admin/Admin_adv_siteadd.aspx?action=add", "typeid", typeid, "S_sortname", name, "S_jifeng", "30",
                                                 "S_rebate", "1", "S_w", "468", "S_H", "60", "S_num", "2", "S_remark", ""))
        ' The slot id is read from the listing row whose name cell matches, allowing whitespace
        ' between the cells.
        Return Find(admin.GetPage("/Admin/Admin_Adv_site.aspx"), "<td>(\d+)</td>\s*<td>" & name & "</td>")
    End Function

    ''' <summary>Places an ad in a slot for a member through Admin_adv_add.aspx; returns the answer page.</summary>
    Private Shared Function PlaceAd(ByVal admin As Site, ByVal userid As String, ByVal typeid As String, ByVal slot As String,
                                    ByVal points As String, ByVal webname As String) As String
        ' The run starts yesterday and ends 30 days ahead, so today falls inside it; the answer is
        ' returned unchecked so callers can assert success or refusal.
        Return admin.Post("/Admin/Admin_adv_add.aspx?action=add", "A_userid", userid, "typeid", typeid, "sortid", slot, "A_jifen", points,
                          "A_rebate", "1", "A_starttime", Date.Today.AddDays(-1).ToString("yyyy-MM-dd"),
                          "A_endtime", Date.Today.AddDays(30).ToString("yyyy-MM-dd"), "A_pic", webname & ".gif", "A_webname", webname,
                          "A_website", "http://ad.example/", "A_explain", "", "A_unit", "0")
    End Function

    Private Shared Function AdTypeId(ByVal admin As Site) As String
        ' The first type option on the ad add page is the type every ad test places under.
        Return Find(admin.GetPage("/Admin/Admin_adv_add.aspx"), "<select name=""typeid""><option value=""(\d+)""")
    End Function

    ' ---------- ad slots and placed ads ----------

    <Fact>
    Public Sub AdSlotIsAddedEditedShownAsEmbedCodeAndDeleted()
        Dim admin = New Site().AsAdmin()
        Dim name = Unique("位")
        Dim id = AddSlot(admin, name)
        Dim form = admin.GetPage("/Admin/Admin_adv_siteedit.aspx?id=" & id)
        Assert.Contains("value=""" & name & """", form)
        ' The type already selected on the edit form is posted back, so the slot's type does not
        ' change.
        Dim typeid = Find(form, "<option value=""(\d+)"" selected")
        ' The edit changes the points to 60, rebate to 0.8, size to 120 by 90 and count to 3.
        Assert.Contains("修改成功", admin.Post("/Admin/Admin_adv_siteedit.aspx?action=add", "id", id, "typeid", typeid, "S_sortname", name & "改",
                                             "S_jifeng", "60", "S_rebate", "0.8", "S_w", "120", "S_H", "90", "S_num", "3", "S_remark", "r"))
        Dim row = RowOf(admin.GetPage("/Admin/Admin_Adv_site.aspx"), name & "改")
        Assert.Contains("<td>120</td>", row)
        Assert.Contains("<td>60</td>", row)
        ' The embed code joins the slot id and the new count 3, with the ampersand HTML-encoded as
        ' &amp;.
        Assert.Contains("/AD/ad.aspx?typeid=" & id & "&amp;adnum=3", admin.GetPage("/Admin/Admin_Adv_sitydy.aspx?id=" & id))
        ' Deletion is a plain GET; its answer is ignored and checked through the listing instead.
        admin.GetPage("/Admin/Admin_Adv_site.aspx?action=del&id=" & id)
        Assert.DoesNotContain(name, admin.GetPage("/Admin/Admin_Adv_site.aspx"))
    End Sub

    <Fact>
    Public Sub SlotSizeMustBeNumeric()
        ' Only the width is non-numeric ("wide"), so the width check is the one expected to refuse
        ' the post.
        Dim html = New Site().AsAdmin().Post("/Admin/Admin_adv_siteadd.aspx?action=add", "typeid", "1", "S_sortname", Unique("位"),
                                              "S_jifeng", "30", "S_w", "wide", "S_H", "60", "S_num", "1")
        Assert.Contains("广告宽度只能是数字", html)
    End Sub

    <Fact>
    Public Sub AdIsPlacedForMemberEditedApprovedShownAndDeleted()
        Dim admin = New Site().AsAdmin()
        Dim member = MemberWithPoints()
        Dim slot = AddSlot(admin, Unique("位"))
        Dim typeid = AdTypeId(admin)
        Dim web = Unique("ad")
        Assert.Contains("广告投放成功", PlaceAd(admin, member, typeid, slot, "0", web))
        ' The unit value is appended later: the test expects the ad on unit=0 before approval and
        ' on unit=1 after.
        Dim list = "/Admin/Admin_Adv_list.aspx?typeid=" & typeid & "&unit="
        ' The ad id is taken from the edit link in the row holding this ad's web name.
        Dim id = Find(RowOf(admin.GetPage(list & "0"), web), "Admin_adv_edit.aspx\?id=(\d+)")
        Assert.Contains("value=""" & web & """", admin.GetPage("/Admin/Admin_adv_edit.aspx?id=" & id & "&typeid=" & typeid & "&unit=0"))
        ' the member's picture, uploaded as on user_adv_sendphoto.aspx, is shown on the slot and deleted with the ad
        Dim pic = Find(New Site().AsMember(member).PostBack("/upload/imageShowload.aspx?imgvalue=A_pic", "btnUpload", {}, "file1", "ad.png", Png()), "FileName=([^&""]+\.png)")

        ' The edit swaps in the uploaded picture and appends "x" to the web name.
        Assert.Contains("广告修改成功", admin.Post("/Admin/Admin_adv_edit.aspx?action=add&id=" & id & "&unit=0", "A_userid", member, "typeid", typeid,
            "sortid", slot, "A_jifen", "0", "A_rebate", "1", "A_starttime", Date.Today.AddDays(-1).ToString("yyyy-MM-dd"),
            "A_endtime", Date.Today.AddDays(30).ToString("yyyy-MM-dd"), "A_pic", pic, "A_webname", web & "x",
            "A_website", "http://ad.example/", "A_explain", "", "A_unit", "0"))
        Assert.Contains("广告审核成功", admin.GetPage(list & "0&action=ok&id=" & id))
        Assert.Contains(web & "x", admin.GetPage(list & "1"))
        ' The public ad page for the slot, asking for 2 ads, must reference the uploaded picture
        ' under /Ad/Systemad/.
        Assert.Contains("/Ad/Systemad/" & pic, New Site().GetPage("/AD/ad.aspx?typeid=" & slot & "&adnum=2"))
        ' Fetching the picture must return content containing "PNG".
        Assert.Contains("PNG", New Site().GetPage("/Ad/Systemad/" & pic))

        ' Deleting the ad from the approved list must also remove its picture, which the next
        ' assertion checks.
        Assert.Contains("广告删除成功", admin.GetPage(list & "1&action=del&id=" & id))
        Assert.DoesNotContain("PNG", New Site().GetPage("/Ad/Systemad/" & pic))
        Assert.DoesNotContain(web, admin.GetPage(list & "1"))
        ' The slot is removed last, after its ad.
        admin.GetPage("/Admin/Admin_Adv_site.aspx?action=del&id=" & slot)
    End Sub

    <Fact>
    Public Sub AdForUnknownMemberIsRefused()
        Dim admin = New Site().AsAdmin()
        Dim web = Unique("ad")
        ' The member name is a fresh Unique value, expected to match no account, and slot "0" is
        ' used.
        Assert.Contains("输入的会员名不存在", PlaceAd(admin, Unique("nobody"), AdTypeId(admin), "0", "0", web))
        Assert.DoesNotContain(web, admin.GetPage("/Admin/Admin_Adv_list.aspx?typeid=" & AdTypeId(admin) & "&unit=0"))
    End Sub

    <Fact>
    Public Sub AdApprovalNeedsEnoughPoints()
        Dim admin = New Site().AsAdmin()
        Dim typeid = AdTypeId(admin)
        Dim web = Unique("ad")
        ' The ad costs 300 points while the new member has 0, so placing it succeeds but approval
        ' must not.
        PlaceAd(admin, MemberWithPoints(), typeid, "0", "300", web)
        Dim list = "/Admin/Admin_Adv_list.aspx?typeid=" & typeid & "&unit="
        Dim id = Find(RowOf(admin.GetPage(list & "0"), web), "Admin_adv_edit.aspx\?id=(\d+)")
        Assert.Contains("此会员的积分点数不足", admin.GetPage(list & "0&action=ok&id=" & id))
        ' A refused approval leaves the ad on the pending list.
        Assert.Contains(web, admin.GetPage(list & "0"))
        ' Cleanup deletes the pending ad.
        admin.GetPage(list & "0&action=del&id=" & id)
    End Sub

    ' ---------- keyword ads ----------

    <Fact>
    Public Sub KeywordAdIsAddedEditedApprovedAndDeleted()
        Dim admin = New Site().AsAdmin()
        Dim member = MemberWithPoints()
        Dim keyword = Unique("词")
        Dim page = "/Admin/Admin_adv_keyword.aspx?menuid=2&typeid=1"
        ' The add answer is itself the keyword listing, so the row and its id are read from it
        ' directly.
        Dim html = admin.Post(page & "&action=add", "keyword1", keyword, "userid", member, "pic", "k.gif", "weburl", "http://k.example/", "datatimed", "0")
        Dim id = Find(RowOf(html, keyword), "&id=(\d+)")
        ' A new keyword ad starts unapproved.
        Assert.Contains("未审核", RowOf(html, keyword))

        Assert.Contains("value=""" & keyword & """", admin.GetPage("/Admin/Admin_adv_keywordedit.aspx?menuid=2&typeid=1&id=" & id))
        ' The edit form names the field keyword, unlike keyword1 on add, and posts send=ok.
        Assert.Contains("修改成功", admin.Post("/Admin/Admin_adv_keywordedit.aspx?menuid=2&typeid=1&id=" & id, "send", "ok",
                                             "keyword", keyword & "改", "pic", "k2.gif", "weburl", "http://k2.example/", "datatimed", ""))
        ' Approval is a GET whose answer is the listing showing the edited row.
        Dim row = RowOf(admin.GetPage(page & "&action=ok&id=" & id), keyword & "改")
        Assert.Contains("已审核", row)
        Assert.Contains("k2.gif", row)
        ' The original keyword is a prefix of the edited one, so its absence covers both names.
        Assert.DoesNotContain(keyword, admin.GetPage(page & "&action=del&id=" & id))
    End Sub

    <Fact>
    Public Sub KeywordIsSoldOncePerSectionAndSlot()
        Dim admin = New Site().AsAdmin()
        Dim keyword = Unique("词")
        Dim page = "/Admin/Admin_adv_keyword.aspx?menuid=1&typeid=2"
        ' The userid values "x" and "y" are arbitrary; the duplicate check is on the keyword
        ' within this menuid and typeid.
        Dim html = admin.Post(page & "&action=add", "keyword1", keyword, "userid", "x", "pic", "", "weburl", "", "datatimed", "10")
        Assert.Contains("此行业关键词已经被注册", admin.Post(page & "&action=add", "keyword1", keyword, "userid", "y", "pic", "", "weburl", "", "datatimed", "10"))
        ' Cleanup removes the first registration, found in the first add's answer.
        admin.GetPage(page & "&action=del&id=" & Find(RowOf(html, keyword), "&id=(\d+)"))
    End Sub

    <Fact>
    Public Sub KeywordApprovalNeedsEnoughPoints()
        Dim admin = New Site().AsAdmin()
        Dim keyword = Unique("词")
        Dim page = "/Admin/Admin_adv_keyword.aspx?menuid=3&typeid=1"
        ' The keyword runs for 60 while the member holds 0 points, so approval must be refused.
        Dim html = admin.Post(page & "&action=add", "keyword1", keyword, "userid", MemberWithPoints(), "pic", "", "weburl", "", "datatimed", "60")
        Dim id = Find(RowOf(html, keyword), "&id=(\d+)")
        Assert.Contains("此会员的积分点数不足", admin.GetPage(page & "&action=ok&id=" & id))
        ' The refused keyword stays unapproved in the listing.
        Assert.Contains("未审核", RowOf(admin.GetPage(page), keyword))
        admin.GetPage(page & "&action=del&id=" & id)
    End Sub

    ' ---------- point prices ----------

    <Fact>
    Public Sub PointPricesAreSaved()
        Dim admin = New Site().AsAdmin()
        Dim names = {"bigclass", "smallclass", "info_tj", "info_hot", "products_tj", "products_hot", "company_tj", "company_hot",
                     "company_company", "company_info", "company_products", "company_job", "News_zg", "News_left", "News_right"}
        Dim html = admin.GetPage("/Admin/Admin_adv_config.aspx")
        ' The regex allows an empty value (\d*), so a blank price is captured as "".
        Dim before = names.Select(Function(n) Find(html, "name=""" & n & """ value=""(\d*)""")).ToArray()
        ' Interleaves each name with the value at the same index, e.g. {"bigclass", v0,
        ' "smallclass", v1, …}.
        Dim fields = Function(values As String()) names.SelectMany(Function(n, i) {n, values(i)}).ToArray()
        ' ToArray copies the prices so changing one leaves before intact for the restore.
        Dim changed = before.ToArray()
        ' The "0" prefix turns a blank into 0; e.g. "5" becomes "05", then 5 + 7 = 12.
        changed(14) = CStr(CInt("0" & before(14)) + 7)
        Try
            Assert.Contains("设置成功", admin.Post("/Admin/Admin_adv_config.aspx?action=edit", fields(changed)))
            Assert.Contains("name=""News_right"" value=""" & changed(14) & """", admin.GetPage("/Admin/Admin_adv_config.aspx"))
        Finally
            ' The original prices are posted back even if an assertion fails.
            admin.Post("/Admin/Admin_adv_config.aspx?action=edit", fields(before))
        End Try
        Assert.Contains("name=""News_right"" value=""" & before(14) & """", admin.GetPage("/Admin/Admin_adv_config.aspx"))
    End Sub

    ' ---------- homepage slideshow and recommended links ----------

    Private Shared Function Slides(ByVal note As String, ByVal skip As String) As String()
        Dim fields As New List(Of String)
        ' Five slides with three fields each, named picurl01 to shuomin05, plus beizhu give 32
        ' strings.
        For n = 1 To 5
            For Each f In {"picurl0", "httpurl0", "shuomin0"}
                fields.Add(f & n)
                ' Each value is its field name plus the note, e.g. "shuomin03N", except the field
                ' named by skip, which is left empty.
                fields.Add(If(f & n = skip, "", f & n & note))
            Next
        Next
        fields.Add("beizhu")
        fields.Add(note)
        Return fields.ToArray()
    End Function

    <Fact>
    Public Sub SlideshowSetIsAddedEditedAndDeleted()
        Dim admin = New Site().AsAdmin()
        Dim note = Unique("首页")
        Dim html = admin.Post("/Admin/Ad_hdp_add.aspx?action=save", Slides(note, ""))
        ' The save answer is the listing, from which the set's id is read.
        Dim id = Find(RowOf(html, note), "Ad_hdp_edit.aspx\?id=(\d+)")
        Assert.Contains("value=""shuomin03" & note & """", admin.GetPage("/Admin/Ad_hdp_edit.aspx?id=" & id))

        ' The edit reposts every slide field with the note extended by "b" and adds send=ok.
        Dim edited = Slides(note & "b", "").Concat({"send", "ok"}).ToArray()
        Assert.Contains("修改成功", admin.Post("/Admin/Ad_hdp_edit.aspx?id=" & id, edited))
        ' The public slideshow page must show the edited picture value for slide 02.
        Assert.Contains("picurl02" & note & "b", New Site().GetPage("/AD/Flashad.aspx?id=" & id))
        ' The original note is a prefix of the edited one, so one absence check covers both.
        Assert.DoesNotContain(note, admin.Post("/Admin/Ad_hdp_add.aspx?action=delall", "id", id))
    End Sub

    <Fact>
    Public Sub SlideshowSetNeedsEveryField()
        Dim note = Unique("首页")
        ' Leaving picurl03 empty must name slide 03 in the refusal.
        Dim html = New Site().AsAdmin().Post("/Admin/Ad_hdp_add.aspx?action=save", Slides(note, "picurl03"))
        Assert.Contains("请输入图片03", html)
        ' The refused set must not appear on the add page's list.
        Assert.DoesNotContain(note, New Site().AsAdmin().GetPage("/Admin/Ad_hdp_add.aspx"))
    End Sub

    <Fact>
    Public Sub RecommendedLinkIsAddedEditedAndDeleted()
        Dim admin = New Site().AsAdmin()
        Dim title = Unique("推荐")
        Dim html = admin.Post("/Admin/Ad_info_tuijian.aspx?action=save", "i_title", title, "i_turl", "http://tj.example/", "i_ontop", "1",
                              "i_color", "red", "i_comment", "c")
        ' The save answer is the listing, from which the edit id is read.
        Dim id = Find(RowOf(html, title), "Ad_info_edit.aspx\?id=(\d+)")
        Assert.Contains("value=""" & title & """", admin.GetPage("/Admin/Ad_info_edit.aspx?id=" & id))
        Assert.Contains("修改成功", admin.Post("/Admin/Ad_info_edit.aspx?id=" & id, "send", "ok", "i_title", title & "改", "i_turl", "http://tj2.example/",
                                             "i_ontop", "0", "i_color", "", "i_comment", ""))
        ' The row under the new title must carry the new URL.
        Assert.Contains("http://tj2.example/", RowOf(admin.GetPage("/Admin/Ad_info_tuijian.aspx"), title & "改"))
        Assert.DoesNotContain(title, admin.GetPage("/Admin/Ad_info_tuijian.aspx?action=del&id=" & id))
    End Sub

    <Fact>
    Public Sub RecommendedLinkNeedsTitle()
        ' An empty title is refused before anything else is checked.
        Assert.Contains("请输入推荐信息标题", New Site().AsAdmin().Post("/Admin/Ad_info_tuijian.aspx?action=save", "i_title", "", "i_turl", "http://x/", "i_ontop", "1"))
    End Sub

    ' ---------- friend links ----------

    <Fact>
    Public Sub FriendLinkIsAddedEditedAndDeleted()
        Dim admin = New Site().AsAdmin()
        Dim name = Unique("友链")
        ' The add form must post to Links_set with the Link_add action that the next call uses.
        Assert.Contains("action=""Links_set.aspx?action=Link_add""", admin.GetPage("/Admin/Links_add.aspx"))
        ' Type 3 is posted, and the row below must show the type label the test expects for it.
        Assert.Contains("添加成功", admin.Post("/Admin/Links_set.aspx?action=Link_add", "l_name", name, "L_url", "http://l.example/", "L_type", "3",
                                             "L_tw", "0", "L_pic", "", "L_unit", "1", "L_order", "0"))
        Dim row = RowOf(admin.GetPage("/Admin/Links_manger.aspx?passed=1"), name)
        Assert.Contains("合作伙伴", row)
        Dim id = Find(row, "Links_edit.aspx\?id=(\d+)")
        Assert.Contains("value=""" & name & """", admin.GetPage("/Admin/Links_edit.aspx?id=" & id))
        ' The edit turns L_unit from 1 to 0 and adds a logo; its answer is not checked.
        admin.Post("/Admin/Links_set.aspx?action=Link_edit&id=" & id, "id", id, "l_name", name, "L_url", "http://l.example/", "L_type", "3",
                   "L_tw", "1", "L_pic", "logo.gif", "L_unit", "0", "L_order", "2")
        ' After the edit the link shows under passed=0 with linktype=1 and no longer under
        ' passed=1.
        Assert.Contains("logo.gif", RowOf(admin.GetPage("/Admin/Links_manger.aspx?passed=0&linktype=1"), name))
        Assert.DoesNotContain(name, admin.GetPage("/Admin/Links_manger.aspx?passed=1"))
        ' Deletion goes through the bulk delall action with a single id.
        Assert.Contains("删除成功", admin.Post("/Admin/Links_set.aspx?action=delall", "id", id))
        Assert.DoesNotContain(name, admin.GetPage("/Admin/Links_manger.aspx"))
    End Sub

    <Fact>
    Public Sub EditingAMissingLinkIsRefused()
        ' Id 999999999 is assumed to match no link.
        Assert.Contains("未找到相关记录", New Site().AsAdmin().GetPage("/Admin/Links_edit.aspx?id=999999999"))
    End Sub

    ' ---------- polls ----------

    <Fact>
    Public Sub PollIsCreatedInStepsModifiedGivesEmbedCodeAndIsDeleted()
        Dim admin = New Site().AsAdmin()
        Dim title = Unique("调查")
        Dim step2 = admin.GetPage("/Admin/Admin_votestep1.aspx?count=3")
        ' count=3 must give three option inputs named xg.
        Assert.Equal(3, Regex.Matches(step2, "name=""xg""").Count)
        ' The options are comma-separated with an empty third item; colours are given for all
        ' three.
        Dim list = admin.Post("/Admin/Admin_votestep1.aspx?action=save", "count", "3", "title", title, "style", "checkbox", "kg", "0", "overtime", "",
                              "xg", "甲,乙,", "color", "red,blue,green")
        Dim classid = Find(RowOf(list, title), "Admin_votemodify.aspx\?id=(\d+)")
        ' The checkbox style must show as the multiple-choice label.
        Assert.Contains("多选", RowOf(list, title))

        Dim form = admin.GetPage("/Admin/Admin_votemodify.aspx?id=" & classid)
        Assert.Contains("value=""乙""", form)
        Dim ids = Regex.Matches(form, "name=""yc"" value=""(\d+)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
        ' Only two option ids come back, so the empty third item was not stored.
        Assert.Equal(2, ids.Length)
        ' The vote texts pair with the ids by position: the first is renamed, the second blanked,
        ' and a third added; kg 1 closes the poll.
        Assert.Contains("修改投票成功", admin.Post("/Admin/Admin_votemodify.aspx?action=save&id=" & classid, "classid", classid, "Title", title & "改",
                                               "style", "radio", "kg", "1", "overtime", "2030-1-1", "yc", String.Join(",", ids),
                                               "vote", "甲改,,丙", "color", "c1,c2,c3"))
        form = admin.GetPage("/Admin/Admin_votemodify.aspx?id=" & classid)
        Assert.Contains("value=""甲改""", form)
        Assert.Contains("value=""丙""", form)
        ' Blanking an option's text must remove it from the poll.
        Assert.DoesNotContain("value=""乙""", form)
        ' With kg set to 1 the list shows the poll as closed.
        Assert.Contains("关闭", RowOf(admin.GetPage("/Admin/Admin_votelist.aspx"), title & "改"))

        Assert.Contains("/vote/votedy.aspx?id=" & classid, admin.GetPage("/Admin/Admin_votecode.aspx?id=" & classid))
        ' The original title is a prefix of the edited one, so the public page contains it after
        ' the rename.
        Assert.Contains(title, New Site().GetPage("/vote/votedy.aspx?id=" & classid))
        ' Deletion passes id=del and the poll id in classid.
        Assert.Contains("投票删除成功", admin.GetPage("/Admin/Admin_votelist.aspx?id=del&classid=" & classid))
        Assert.DoesNotContain(title, admin.GetPage("/Admin/Admin_votelist.aspx"))
    End Sub

    <Fact>
    Public Sub ModifyingAMissingPollIsRefused()
        Assert.Contains("找不到相关记录", New Site().AsAdmin().GetPage("/Admin/Admin_votemodify.aspx?id=999999999"))
    End Sub

    ' ---------- guestbook ----------

    <Fact>
    Public Sub GuestbookEntryIsApprovedAnsweredPinnedAndDeleted()
        Dim subject = Unique("留言")
        ' The guestbook entry is posted by a signed-in member.
        Dim visitor = New Site().AsMember(MemberWithPoints())
        Assert.Contains("成功保存", visitor.Post("/feedback.aspx?action=send", "name", "访客", "email", "v@example.com", "tel", "1", "subject", subject, "content", "请问价格"))
        Dim admin = New Site().AsAdmin()
        Dim id = Find(RowOf(admin.GetPage("/Admin/Admin_questionlist.aspx"), subject), "Admin_questionedit.aspx\?id=(\d+)")
        ' A new entry starts unapproved.
        Assert.Contains("未审", RowOf(admin.GetPage("/Admin/Admin_questionlist.aspx"), subject))

        ' Approval is a GET whose answer is the listing.
        Assert.Contains("已审", RowOf(admin.GetPage("/Admin/Admin_questionlist.aspx?send=check&id=" & id), subject))
        Assert.Contains("请问价格", admin.GetPage("/Admin/Admin_questionedit.aspx?id=" & id))
        Assert.Contains("修改成功", admin.Post("/Admin/Admin_questionedit.aspx?id=" & id & "&act=save", "title", subject, "comment", "请问价格",
                                             "pass", "1", "recontent", "请来电"))
        ' The public guestbook search must show the saved answer with its reply prefix.
        Assert.Contains("回复：请来电", New Site().GetPage("/feedback.aspx?keyword=" & subject))
        ' Pinning is a POST whose answer is the listing; the row must then show the pinned cell.
        Dim row = RowOf(admin.Post("/Admin/Admin_questionlist.aspx", "send", "ontop", "id", id), subject)
        Assert.Contains("<td>是</td>", row)
        Assert.DoesNotContain(subject, admin.Post("/Admin/Admin_questionlist.aspx", "send", "del", "id", id))
    End Sub

    <Fact>
    Public Sub GuestbookActionWithoutSelectionIsRefused()
        ' A bulk action posted without any id must be refused.
        Assert.Contains("你未选中任何信息", New Site().AsAdmin().Post("/Admin/Admin_questionlist.aspx", "send", "ontop"))
    End Sub

    ' ---------- price inquiries, chat messages, job postings ----------

    <Fact>
    Public Sub PriceInquiryIsFoundViewedAndDeleted()
        ' A Unique buyer address lets the listing search match only this inquiry.
        Dim buyer = Unique("buyer") & "@example.com"
        Dim admin = New Site().AsAdmin()
        ' The inquiry form mails the seller first; the site's mail account (seed values) must be set.
        admin.Post("/Admin/Member_send_email.aspx", "strsend", "isok", "C_emailserver", "127.0.0.1", "C_emailuser", "webmaster@localhost", "C_emailpass", "webmaster")
        ' A separate member publishes the lead the inquiry refers to.
        Dim seller = New Site(), sellerId = MemberCentreTests.RegisterMember(seller), lead = Unique("钢材")
        MemberCentreTests.PublishInfo(seller.AsMember(sellerId), lead, "")
        ' The inquiry is sent anonymously, naming the lead's id and its seller; its answer is
        ' ignored.
        Call New Site().Post("/Info/send_msg.aspx", "to", "seller@example.com", "toname", "王五", "fromname", "李四", "from", buyer,
                        "M_tel", "010-1", "M_adder", "北京", "title", lead, "id", MemberCentreTests.InfoId(seller, lead), "puid", sellerId, "M_userid", "", "object", "请报价")
        Dim html = admin.GetPage("/Admin/Admin_xunjialist.aspx?keyword=" & buyer)
        Dim id = Find(RowOf(html, buyer), "Admin_xunjiaedit.aspx\?id=(\d+)")
        Assert.Contains("请报价", admin.GetPage("/Admin/Admin_xunjiaedit.aspx?id=" & id))
        ' A search on an unrelated keyword must not list the inquiry.
        Assert.DoesNotContain(buyer, admin.GetPage("/Admin/Admin_xunjialist.aspx?keyword=" & Unique("none")))
        ' Posting just the id deletes the inquiry, and the answering list no longer holds the
        ' buyer.
        Assert.DoesNotContain(buyer, admin.Post("/Admin/Admin_xunjialist.aspx", "id", id))
    End Sub

    <Fact>
    Public Sub ChatMessagesAreSearchedAndDeleted()
        Dim sender = MemberWithPoints()
        Dim text = Unique("消息")
        ' The message is sent by GET with action=post to a Unique peer; the answer is ignored.
        Call New Site().AsMember(sender).GetPage("/SMS/senddate.aspx?qq_id=" & Unique("peer") & "&action=post&mesg=" & text)
        Dim admin = New Site().AsAdmin()
        ' The admin list is searched by the sender's id, then the row with the text is picked.
        Dim row = RowOf(admin.GetPage("/Admin/Admin_chatmsglist.aspx?keyword=" & sender), text)
        Assert.Contains(sender, row)
        Assert.Contains("<td>否</td>", row) ' not read yet (ifread 1)
        ' The id is read from the row's selection box.
        Dim id = Find(row, "name=""id"" value=""(\d+)""")
        Assert.DoesNotContain(text, admin.GetPage("/Admin/Admin_chatmsglist.aspx?keyword=" & Unique("none")))
        ' The id is posted with a trailing comma, as a comma-separated selection.
        Assert.DoesNotContain(text, admin.Post("/Admin/Admin_chatmsglist.aspx", "id", id & ","))
    End Sub

    <Fact>
    Public Sub JobPostingsAreSearchedAndDeletedByMember()
        Dim owner = MemberWithPoints()
        Dim job = Unique("职位")
        ' The member posts a job for 3 people; the answer is ignored.
        Call New Site().AsMember(owner).Post("/user/User_work_add.aspx", "send", "add", "job", job, "zpnum", "3", "city", "北京", "zptext", "要求")
        Dim admin = New Site().AsAdmin()
        Dim row = RowOf(admin.GetPage("/Admin/Job_works_list.aspx?key=" & owner), job)
        ' The test expects the row to show "Company " followed by the owner id.
        Assert.Contains("Company " & owner, row)
        Assert.DoesNotContain(job, admin.GetPage("/Admin/Job_works_list.aspx?key=" & Unique("none")))
        ' Deleting by member removes the job, and the answering list must no longer show it.
        Assert.DoesNotContain(job, admin.GetPage("/Admin/Job_works_list.aspx?del=" & owner & "&key=" & owner))
        ' The job must also be gone from the member's own job list.
        Assert.DoesNotContain(job, New Site().AsMember(owner).GetPage("/user/User_work_list.aspx"))
    End Sub
End Class
