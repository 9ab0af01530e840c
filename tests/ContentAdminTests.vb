Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Xunit
Imports b2b.Tests.Site

''' <summary>
''' Back office: trade categories, channels and their articles, static pages, page and SQL tags, info JS snippets,
''' mini-site templates and success cases (issue 7).
''' </summary>
Public Class ContentAdminTests

    ''' <summary>Adds a channel through Channel_add.aspx and returns its id (its folder is /dir).</summary>
    Private Shared Function AddChannel(ByVal site As Site, ByVal dir As String) As String
        ' Posts the whole add form in one request. The display name is the fixed prefix plus dir,
        ' and the lookup below searches the manage list for exactly that text, so the two must
        ' change together.
        site.Post("/Admin/Channel_add.aspx?action=save", "c_name", "频道" & dir, "C_sortname", "新闻", "C_dir", dir, "nav", "1",
                  "Syclass", "0", "NewsListnum", "20", "FileExt_Item", "0", "FileNameType", "0", "StructureType", "0",
                  "HitsOfHot", "100", "ordernum", "1")
        ' The pattern's only group is the id cell that sits directly before the name cell. The id
        ' therefore comes from this channel's row, not from whichever row happens to come first.
        Return Find(site.GetPage("/Admin/channel_manage.aspx"), "<td>(\d+)</td>\s*<td>频道" & dir & "</td>")
    End Function

    ''' <summary>
    ''' Deletion is a plain GET on the manage page. Tests that add a channel call this from Finally,
    ''' so the channel is removed even when an assertion throws.
    ''' </summary>
    Private Shared Sub DeleteChannel(ByVal site As Site, ByVal id As String)
        site.GetPage("/Admin/channel_manage.aspx?action=del&id=" & id)
    End Sub

    ''' <summary>Progress text of the static-page generator.</summary>
    Private Shared Function MakeInfo(ByVal site As Site) As String
        ' Strips every tag so assertions see only the progress text; for example "<b>x</b> y"
        ' becomes "x y".
        Return Regex.Replace(site.GetPage("/Admin/Admin_ShowMakeInfo.aspx"), "<[^>]+>", "")
    End Function

    ''' <summary>Waits until the page answers with text (a new SQL tag restarts the application).</summary>
    Private Shared Function WaitFor(ByVal site As Site, ByVal path As String, ByVal text As String) As String
        Dim html = ""
        ' Up to 60 tries with a 500 ms pause before each, so about 30 seconds in all. The pause
        ' comes first, so even a page that is already ready costs half a second.
        For i = 1 To 60
            Thread.Sleep(500)
            Try
                html = site.GetPage(path)
            Catch ex As Exception
                ' While the application restarts the request can fail. The exception text stands
                ' in for the page, so the loop keeps polling instead of failing the test.
                html = ex.Message
            End Try
            If html.Contains(text) Then Exit For
        Next
        ' Returns the last page or error text even when the text never appeared, so the caller's
        ' assertion fails and shows what the server last answered.
        Return html
    End Function

    Private Shared Function TagJs(ByVal site As Site, ByVal expression As String) As String
        ' The expression is escaped because tag expressions carry parentheses, commas, semicolons
        ' and non-ASCII names, as in the tests below.
        Return site.GetPage("/tagjs.aspx?p=1&t=" & Uri.EscapeDataString(expression))
    End Function

    <Fact>
    Public Sub TradeCategoriesInThreeLevelsKeepTheirTemplates()
        Dim site = New Site().AsAdmin()
        Dim name = Unique("cat")
        ' Adds a top-level class. Its list template name is built from the test's name, so the
        ' check below can tell it apart from the templates of other rows.
        site.Post("/Admin/Admin_Classaction.aspx?action=B_add", "PBC_name", name, "PBC_reorder", "5", "PBC_templet", "list_" & name & ".html")
        Dim html = site.GetPage("/Admin/Admin_Classlist.aspx")
        ' The id is taken from the edit link of the row whose name input holds this name, which
        ' ties it to the class just added.
        Dim bigId = Find(html, "action=B_edit&id=(\d+)"">\s*<td>\d+</td>\s*<td><input type=""text"" name=""PBC_name"" value=""" & name & """")
        Assert.Contains("value=""list_" & name & ".html""", html)

        ' Adds a second-level class under the new top-level one; its list page is then read with
        ' the parent id.
        site.Post("/Admin/Admin_Classaction.aspx?action=S_add", "PSC_bigid", bigId, "PSC_name", name & "s", "PSC_reorder", "1", "PSC_templet", "sort.html")
        html = site.GetPage("/Admin/Admin_smallClasslist.aspx?id=" & bigId)
        ' The edit link carries both the child id and PSC_bigid. Matching both keeps the id from
        ' coming from a row under another parent.
        Dim smallId = Find(html, "action=S_edit&id=(\d+)&PSC_bigid=" & bigId & """")
        Assert.Contains(name & "s", html)

        ' The third-level add form must offer the order field before the third level is posted.
        Assert.Contains("name=""Numorder"" value=""", site.GetPage("/Admin/Admin_ThreeClassadd.aspx?id=" & smallId))
        site.Post("/Admin/Admin_Classaction.aspx?action=Three_add", "SmallClassID", smallId, "ClassName", name & "t", "Numorder", "1",
                  "three_templet", "three.html", "detail_templet", "detail.html")
        html = site.GetPage("/Admin/Admin_ThreeClasslist.aspx?id=" & smallId)
        Dim threeId = Find(html, "action=Three_edit&id=(\d+)&SmallClassID=" & smallId & """")
        ' The edit posts an empty three_templet and a new detail template. The asserts then expect
        ' three.html to be gone, so an empty value replaces the stored template instead of keeping
        ' it.
        site.Post("/Admin/Admin_Classaction.aspx?action=Three_edit&id=" & threeId & "&SmallClassID=" & smallId,
                  "ClassName", name & "T", "NumOrder", "2", "three_templet", "", "detail_templet", "detail2.html")
        html = site.GetPage("/Admin/Admin_ThreeClasslist.aspx?id=" & smallId)
        Assert.Contains("value=""" & name & "T""", html)
        Assert.Contains("value=""detail2.html""", html)
        Assert.DoesNotContain("value=""three.html""", html)
        ' The same third-level id is rendered by both the Info and the Products three pages, each
        ' showing the renamed class in an h3.
        Assert.Contains("<h3>" & name & "T</h3>", site.GetPage("/Info/three.aspx?id=" & threeId))
        Assert.Contains("<h3>" & name & "T</h3>", site.GetPage("/Products/three.aspx?id=" & threeId))

        ' Only the top-level class is deleted here, and the check reads only the top-level list.
        site.GetPage("/Admin/Admin_Classaction.aspx?action=B_del&id=" & bigId)
        Assert.DoesNotContain(name, site.GetPage("/Admin/Admin_Classlist.aspx"))
    End Sub

    <Fact>
    Public Sub ChannelIsAddedEditedDisabledAndDeleted()
        Dim site = New Site().AsAdmin()
        Dim dir = Unique("ch")
        Dim id = AddChannel(site, dir)
        ' The edit posts send=ok with the list count and the other fields. The new name keeps dir,
        ' so the manage list can still be searched for it.
        site.Post("/Admin/Channel_edit.aspx?id=" & id, "send", "ok", "c_name", "改名" & dir, "C_sortname", "新闻", "NewsListnum", "10",
                  "nav", "1", "Syclass", "0", "HitsOfHot", "100", "ordernum", "1")
        Dim html = site.GetPage("/Admin/channel_manage.aspx")
        Assert.Contains("改名" & dir, html)

        ' Action=3 answers with a script that reloads the top frame. The state is then read from
        ' the manage list, which links Action=4 for the same id once the channel is disabled.
        Assert.Contains("top.location", site.GetPage("/Admin/Channel_action.aspx?Action=3&Id=" & id))
        Assert.Contains("Channel_action.aspx?Action=4&Id=" & id & """", site.GetPage("/Admin/channel_manage.aspx"))

        DeleteChannel(site, id)
        ' Checks dir rather than the full name, so any mention of the channel's folder left on the
        ' manage page also fails the test.
        Assert.DoesNotContain(dir, site.GetPage("/Admin/channel_manage.aspx"))
    End Sub

    <Fact>
    Public Sub ArticleGoesToTheRecycleBinAndBack()
        Dim site = New Site().AsAdmin()
        Dim title = Unique("art")
        ' Takes the first class offered by channel 1's add form, so channel 1 must have at least
        ' one class for this test to run.
        Dim bigId = Find(site.GetPage("/Admin/Article_add.aspx?channelid=1"), "name=""BigClassID""[^>]*><option value=""(\d+)""")
        site.Post("/Admin/Article_add.aspx?channelid=1", "Send", "ok", "BigClassID", bigId, "SmlClassid", "0", "Title", title,
                  "Author", "a", "Source", "s", "EditAuthor", "e", "keyword", "k", "hits", "0", "Rate", "0", "Content", "text", "Passed", "1")
        ' The id is the checkbox value in the row whose title cell starts with the title;
        ' searching with K narrows the list first.
        Dim id = Find(site.GetPage("/Admin/Article_Manage.aspx?channelid=1&K=" & title), "value=""(\d+)"" /></td>\s*<td>\d+</td>\s*<td title=""[^""]*"">" & title)

        site.Post("/Admin/Article_Edit.aspx?channelid=1&id=" & id, "Send", "ok", "BigClassID", bigId, "SmlClassid", "0", "Title", title & "E",
                  "Content", "text2", "Rate", "0", "Passed", "1")
        ' Marks the article as a headline. The list then offers the Ctoutiao link for the same id,
        ' which the assertion below looks for.
        site.GetPage("/Admin/Article_action.aspx?action=toutiao&channelid=1&id=" & id)
        Dim html = site.GetPage("/Admin/Article_Manage.aspx?channelid=1&K=" & title)
        Assert.Contains(title & "E", html)
        Assert.Contains("action=Ctoutiao&id=" & id, html)

        ' The closing cell tag limits the check to a table cell, so the title appearing anywhere
        ' outside a cell does not count.
        site.Post("/Admin/Article_action.aspx?action=del&channelid=1", "id", id)
        Assert.DoesNotContain(title & "E</td>", site.GetPage("/Admin/Article_Manage.aspx?channelid=1&K=" & title))
        Assert.Contains(title & "E", site.GetPage("/Admin/Article_Recyclebin.aspx?channelid=1"))
        ' backdel takes the article out of the recycle bin and back into the channel's list.
        site.Post("/Admin/Article_action.aspx?action=backdel&channelid=1", "id", id)
        Assert.Contains(title & "E", site.GetPage("/Admin/Article_Manage.aspx?channelid=1&K=" & title))

        ' del first moves the article to the bin again, then TotallyDel is posted for the same id.
        ' Afterward the bin no longer lists it.
        site.Post("/Admin/Article_action.aspx?action=del&channelid=1", "id", id)
        site.Post("/Admin/Article_action.aspx?action=TotallyDel&channelid=1", "id", id)
        Assert.DoesNotContain(title & "E</td>", site.GetPage("/Admin/Article_Recyclebin.aspx?channelid=1"))
    End Sub

    <Fact>
    Public Sub ArticleClassesAreAddedEditedAndDeleted()
        Dim site = New Site().AsAdmin()
        Dim name = Unique("cls")
        ' Add posts use send=ok in lower case and edit posts use Send=ok; each follows the field
        ' name of its own page.
        site.Post("/Admin/Article_bigclassadd.aspx?channelid=1", "send", "ok", "ClassName", name, "nav", "1", "Content", "")
        Dim bigId = Find(site.GetPage("/Admin/Article_classmanage.aspx?channelid=1"), "<td>(\d+)</td>\s*<td>" & name & "</td>")
        site.Post("/Admin/Article_bigclassedit.aspx?channelid=1&ID=" & bigId, "Send", "ok", "ClassName", name & "E", "nav", "1", "Content", "")
        ' Posting ordernum to the manage page with action=edit sets the class's sort order.
        site.Post("/Admin/Article_classmanage.aspx?action=edit&channelid=1&id=" & bigId, "ordernum", "7")
        site.Post("/Admin/Article_Smallclassadd.aspx?channelid=1", "send", "ok", "Bigclassid", bigId, "Smallname", name & "s", "nav", "1", "Content", "")
        Dim html = site.GetPage("/Admin/Article_classmanage.aspx?channelid=1")
        Assert.Contains(name & "E</td>", html)
        ' Second-level classes are listed under their parent with a "|-- " prefix, which the
        ' pattern must include to find the id.
        Dim smallId = Find(html, "<td>(\d+)</td>\s*<td>\|-- " & name & "s</td>")
        site.Post("/Admin/Article_Smallclassedit.aspx?channelid=1&ID=" & smallId, "Send", "ok", "Smallname", name & "S2", "nav", "1", "Content", "")
        ' The renamed second-level class must appear among the class choices of the article add
        ' form.
        Assert.Contains(name & "S2", site.GetPage("/Admin/Article_add.aspx?channelid=1"))

        ' The child is deleted before its parent. Afterward the manage list must hold neither
        ' name, nor any name built from the same prefix.
        site.GetPage("/Admin/Article_action.aspx?action=S_del&channelid=1&id=" & smallId)
        site.GetPage("/Admin/Article_action.aspx?action=B_del&channelid=1&id=" & bigId)
        Assert.DoesNotContain(name, site.GetPage("/Admin/Article_classmanage.aspx?channelid=1"))
    End Sub

    <Fact>
    Public Sub UploadedFilesOfAChannelAreListedAndDeleted()
        Dim site = New Site().AsAdmin()
        Dim dir = Unique("up")
        Dim id = AddChannel(site, dir)
        Try
            ' No page uploads into a channel, so the file is put where the editor's uploads go.
            Dim folder = Path.Combine(Root(), "002_solteTec", "site", dir, "UploadFiles")
            Directory.CreateDirectory(folder)
            ' The file holds the single character x, which is what the fetch through the
            ' top-pictures page must return.
            File.WriteAllText(Path.Combine(folder, "photo.jpg"), "x")
            Dim html = site.GetPage("/Admin/Article_uploadfile.aspx?channelid=" & id)
            Assert.Contains("photo.jpg", html)
            ' The upload list shows a type description derived from the .jpg extension.
            Assert.Contains("JPG 图像", html)
            ' The channel's top pictures link the file in the folder the upload manager lists
            site.Post("/Admin/Article_bigclassadd.aspx?channelid=" & id, "send", "ok", "ClassName", "c", "nav", "1", "Content", "")
            Dim bigId = Find(site.GetPage("/Admin/Article_add.aspx?channelid=" & id), "name=""BigClassID""[^>]*><option value=""(\d+)""")
            ' Isphoto=1 with Photo=photo.jpg makes this a picture article pointing at the file
            ' written above.
            site.Post("/Admin/Article_add.aspx?channelid=" & id, "Send", "ok", "BigClassID", bigId, "SmlClassid", "0", "Title", "图" & dir,
                      "Content", "text", "Rate", "0", "Passed", "1", "hits", "0", "Isphoto", "1", "Photo", "photo.jpg")
            ' The image source is read relative to the channel folder and fetched. Getting back x
            ' proves it points at the written file.
            Dim pic = Find(site.GetPage("/" & dir & "/Top_Pic.aspx"), "<img src=""([^""]+)""")
            Assert.Equal("x", site.GetPage("/" & dir & "/" & pic))
            ' The delete is a GET that names the file. The message must count one deleted file,
            ' and the file must then be gone from disk.
            Assert.Contains("共有 1 个文件删除成功", site.GetPage("/Admin/Article_uploadfile.aspx?channelid=" & id & "&action=del&FileName=photo.jpg"))
            Assert.False(File.Exists(Path.Combine(folder, "photo.jpg")))
        Finally
            DeleteChannel(site, id)
        End Try
    End Sub

    <Fact>
    Public Sub ChannelHomeAndSinglePagesAreGeneratedUnderTheSiteRoot()
        Dim site = New Site().AsAdmin()
        Dim dir = Unique("mk")
        Dim id = AddChannel(site, dir)
        Try
            ' Generating the channel home reports the page's path relative to the admin folder.
            ' The generated page under the site root must carry the channel's name.
            Assert.Contains("../" & dir & "/index.html", site.GetPage("/Admin/Article_make_index.aspx?channelid=" & id))
            Assert.Contains("频道" & dir, site.GetPage("/" & dir & "/index.html"))

            Dim mark = Unique("页面")
            ' The source URL is escaped because it carries its own ? and =. The output file is
            ' polled for the mark, since generation finishes later than this request.
            site.GetPage("/Admin/Admin_MakeHtml.aspx?url=" & Uri.EscapeDataString("Admin/Admin_Success.aspx?name=" & mark) & "&to=" & dir & "/one.html")
            Assert.Contains(mark, WaitFor(site, "/" & dir & "/one.html", mark))
        Finally
            DeleteChannel(site, id)
        End Try
    End Sub

    <Fact>
    Public Sub GenerationCanBeSuspendedResumedAndCancelled()
        Dim site = New Site().AsAdmin()
        Dim dir = Unique("mk")
        Dim id = AddChannel(site, dir)
        Try
            ' 11 list pages: the generator rests 2 s after every 10, so the task is still running when suspended
            For i = 1 To 11
                site.Post("/Admin/Article_bigclassadd.aspx?channelid=" & id, "send", "ok", "ClassName", "c" & i, "nav", "1", "Content", "")
            Next
            ' c11 is the class whose list page the test waits for after resuming.
            Dim classId = Find(site.GetPage("/Admin/Article_classmanage.aspx?channelid=" & id), "<td>(\d+)</td>\s*<td>c11</td>")
            ' action=21 starts generating the channel's article pages. The task must still be
            ' running after this request for the suspend below to catch it.
            site.GetPage("/Admin/Admin_MakeHtml.aspx?action=21&channel=" & dir & "&channeltype=article")
            Assert.Contains("处理暂停状态", site.GetPage("/Admin/Admin_MakeHtml.aspx?suspend=1"))
            ' After 1.5 seconds the progress page must still report the suspended state, which
            ' shows the task stopped instead of finishing.
            Thread.Sleep(1500)
            Assert.Contains("处理暂停状态", MakeInfo(site))

            ' The resume answer no longer shows the suspended state, and the c11 list page must
            ' then appear on disk.
            Assert.DoesNotContain("处理暂停状态", site.GetPage("/Admin/Admin_MakeHtml.aspx?resume=1"))
            Assert.Contains("c11", WaitFor(site, "/" & dir & "/list_" & classId & ".html", "c11"))

            ' A second run is started only to be cancelled. The cancel answer, stripped of tags,
            ' must report zero tasks left.
            site.GetPage("/Admin/Admin_MakeHtml.aspx?action=21&channel=" & dir & "&channeltype=article")
            Assert.Contains("共有 0 个生成任务", Regex.Replace(site.GetPage("/Admin/Admin_MakeHtml.aspx?cancel=1"), "<[^>]+>", ""))
        Finally
            DeleteChannel(site, id)
        End Try
    End Sub

    <Fact>
    Public Sub GeneratorListsShowTheirGenerateLinks()
        Dim site = New Site().AsAdmin()
        ' Each generator list links Admin_MakeHtml with its own action code. Articles use 24;
        ' info, products, shopping and company use 3 with their channel name; classified ads use
        ' 33.
        Assert.Contains("Admin_MakeHtml.aspx?action=24&channel=article", site.GetPage("/Admin/Article_MakeHtml.aspx?channelid=1"))
        Assert.Contains("Admin_MakeHtml.aspx?action=3&channel=info", site.GetPage("/Admin/Info_MakeHtml.aspx"))
        Assert.Contains("Admin_MakeHtml.aspx?action=3&channel=products", site.GetPage("/Admin/products_makehtml.aspx"))
        Assert.Contains("Admin_MakeHtml.aspx?action=3&channel=shopping", site.GetPage("/Admin/shopping_MakeHtml.aspx"))
        Assert.Contains("Admin_MakeHtml.aspx?action=3&channel=company", site.GetPage("/Admin/Company_MakeHtml.aspx"))
        Assert.Contains("Admin_MakeHtml.aspx?action=33", site.GetPage("/Admin/Classad_MakeHtml.aspx"))
    End Sub

    <Fact>
    Public Sub PageTagBuilderShowsTheParametersOfATag()
        Dim site = New Site().AsAdmin()
        Dim html = site.GetPage("/Admin/Admin_PageTags_Add.aspx?channel=info")
        Assert.Contains("<option value=""CreateInfo"">", html)
        ' Posts back as a change of the tag list would, with the view state and event validation
        ' taken from the first GET, so the page handles it as its own postback.
        html = site.Post("/Admin/Admin_PageTags_Add.aspx?channel=info", "__VIEWSTATE", Hidden(html, "__VIEWSTATE"),
                         "__EVENTVALIDATION", Hidden(html, "__EVENTVALIDATION"), "__EVENTTARGET", "txtTagName", "__EVENTARGUMENT", "",
                         "txtTagName", "CreateLinks")
        ' The answer holds an input for each parameter of CreateLinks, with ids that start with
        ' i_P_.
        Assert.Contains("id='i_P_linkType'", html)
        Assert.Contains("id='i_P_linkCount'", html)
    End Sub

    <Fact>
    Public Sub SelectClassHandsTheChosenClassesToTheOpener()
        Dim site = New Site().AsAdmin()
        ' The current value passed in val comes back preselected in the class list.
        Dim html = site.GetPage("/Admin/Admin_SelectClass.aspx?id=s_P_classes&val=B1!")
        Assert.Contains("selected=""selected"" value=""B1!""", html)
        ' Submitting OK returns a script that writes the chosen value into the opener's field
        ' named by the id in the query.
        html = site.Post("/Admin/Admin_SelectClass.aspx?id=s_P_classes&val=B1!", "__VIEWSTATE", Hidden(html, "__VIEWSTATE"),
                         "__EVENTVALIDATION", Hidden(html, "__EVENTVALIDATION"), "lstClasses", "B1!", "btnOK", "确定")
        Assert.Contains("opener.document.getElementById('s_P_classes').value='B1!';", html)
    End Sub

    <Fact>
    Public Sub SqlTagIsCompiledListedPreviewedAndEdited()
        Dim site = New Site().AsAdmin()
        Dim name = Unique("tag")
        ' The tag selects one column and renders it in bold through Field. With T_Language VbAspx
        ' the server compiles the template.
        site.Post("/Admin/Admin_SQLTag_Add.aspx", "T_NAME", name, "T_SQL", "SELECT PBC_name FROM Asean_BigClass",
                  "T_HTML", "<b><%= Field(""PBC_name"") %></b>", "T_Remark", "", "IsUsable", "1", "T_Language", "VbAspx")
        ' the new dll in bin restarts the application
        Dim html = WaitFor(site, "/Admin/Admin_SQLTag.aspx", "b2b.ST_" & name)
        Dim id = Find(html, "<td>(\d+)</td>\s*<td>" & name & "</td>")
        ' The rendered tag is fetched through tagjs and polled too, since the restart can still be
        ' under way.
        Assert.Contains("<b>", WaitFor(site, "/tagjs.aspx?p=1&t=" & Uri.EscapeDataString("SQLTAG(" & name & ")"), "<b>"))
        Assert.Contains("PBC_name", site.Post("/Admin/Admin_SQLTag_GetFields.aspx", "sql", "SELECT PBC_name FROM Asean_BigClass", "args", ""))
        ' A fresh Site with no login must not get the field names back for the same SQL.
        Assert.DoesNotContain("PBC_name", New Site().Post("/Admin/Admin_SQLTag_GetFields.aspx", "sql", "SELECT PBC_name FROM Asean_BigClass", "args", ""))
        ' A second tag with the same name is refused with the already-exists text.
        Assert.Contains("标签已经存在", site.Post("/Admin/Admin_SQLTag_Add.aspx", "T_NAME", name, "T_SQL", "SELECT 1", "T_HTML", "x",
                                               "IsUsable", "1", "T_Language", "VbAspx"))

        ' Editing recompiles with italic markup; polling for <i> waits out the second restart.
        site.Post("/Admin/Admin_SQLTag_Edit.aspx?id=" & id, "T_NAME", name, "T_SQL", "SELECT PBC_name FROM Asean_BigClass",
                  "T_HTML", "<i><%= Field(""PBC_name"") %></i>", "T_Remark", "edited", "IsUsable", "1", "T_Language", "VbAspx")
        Assert.Contains("<i>", WaitFor(site, "/tagjs.aspx?p=1&t=" & Uri.EscapeDataString("SQLTAG(" & name & ")"), "<i>"))

        site.GetPage("/Admin/Admin_SQLTag.aspx?action=del&id=" & id)
        Assert.DoesNotContain(name, site.GetPage("/Admin/Admin_SQLTag.aspx"))
    End Sub

    <Fact>
    Public Sub SqlTagThatDoesNotCompileIsRefusedWithTheCompilerMessage()
        Dim site = New Site().AsAdmin()
        Dim name = Unique("bad")
        ' The template holds a Dim with no type, so compiling fails. The page must echo the error
        ' heading and the compiler's Type expected message, and save nothing.
        Dim html = site.Post("/Admin/Admin_SQLTag_Add.aspx", "T_NAME", name, "T_SQL", "SELECT 1", "T_HTML", "<% Dim x As = %>",
                             "IsUsable", "1", "T_Language", "VbAspx")
        Assert.Contains("编译错误", html)
        Assert.Contains("Type expected", html)
        Assert.DoesNotContain(name, site.GetPage("/Admin/Admin_SQLTag.aspx"))
    End Sub

    <Fact>
    Public Sub TagDllsOfTheFirstCommitAreImportedAndWork()
        Dim site = New Site().AsAdmin()
        ' restdll imports the bundled tag assemblies. The three expected tags must then be listed,
        ' and each must render.
        site.GetPage("/Admin/Admin_SQLTag.aspx?action=restdll")
        Dim html = site.GetPage("/Admin/Admin_SQLTag.aspx")
        Assert.Contains("<td>ArticleContent</td>", html)
        Assert.Contains("<td>works</td>", html)
        Assert.Contains("<td>版权信息</td>", html)
        Assert.Contains("Copyright", TagJs(site, "SQLTAG(版权信息)"))
        Assert.Contains("<table>", TagJs(site, "SQLTAG(works)"))
        ' ArticleContent takes its arguments inside the parentheses; with these arguments it
        ' renders the no-matching-records text.
        Assert.Contains("没有找到符合条件的记录", TagJs(site, "SQLTAG(ArticleContent,article;0;文章,;)"))
    End Sub

    <Fact>
    Public Sub InfoJsSnippetIsAddedEditedAndDeleted()
        Dim site = New Site().AsAdmin()
        Dim title = Unique("js")
        ' Adds a snippet with no class filter; the list is then searched for the title to get its
        ' id.
        site.Post("/Admin/info_makejs.aspx?action=save", "Title", title, "bigclassid", "0", "smlclassid", "0", "Strtype", "1",
                  "pictype", "0", "showstrtype", "0", "view", "", "Num", "10", "Hnum", "2", "Text", "20")
        Dim id = Find(site.GetPage("/Admin/info_makejs.aspx"), "<td>(\d+)</td>\s*<td>" & title & "</td>")
        ' The edit posts only the title and the three counts. The edit form must then show the new
        ' title.
        site.Post("/Admin/info_editjs.aspx?action=save&id=" & id, "Title", title & "E", "Num", "5", "Hnum", "1", "Text", "10")
        Assert.Contains("value=""" & title & "E""", site.GetPage("/Admin/info_editjs.aspx?id=" & id))
        site.GetPage("/Admin/info_makejs.aspx?action=del&id=" & id)
        Assert.DoesNotContain(title, site.GetPage("/Admin/info_makejs.aspx"))
    End Sub

    <Fact>
    Public Sub InfoJsSnippetWithoutTitleIsRefused()
        ' An empty title is answered with the prompt to enter a JS name.
        Dim html = New Site().AsAdmin().Post("/Admin/info_makejs.aspx?action=save", "Title", "", "Num", "10", "Hnum", "1", "Text", "20")
        Assert.Contains("请输入JS名称", html)
    End Sub

    <Fact>
    Public Sub MiniSiteTemplateIsAddedEditedAndDeleted()
        Dim site = New Site().AsAdmin()
        Dim name = Unique("tpl")
        ' T_files names the folder the template uses; the test removes that folder itself at the
        ' end.
        site.Post("/Admin/Member_template_add.aspx", "send", "ok", "T_templet", name, "T_files", "testtemplate", "T_other", "",
                  "T_unit", "6", "T_pic", "", "T_info", "<p>" & name & "</p>")
        Dim id = Find(site.GetPage("/Admin/Member_templetlist.aspx"), "<td>(\d+)</td>\s*<td>" & name & "</td>")
        ' The edit form shows T_info HTML-encoded, so the check looks for &lt;p&gt; rather than
        ' <p>.
        Assert.Contains("&lt;p&gt;" & name, site.GetPage("/Admin/Member_template_edit.aspx?id=" & id))
        site.Post("/Admin/Member_template_edit.aspx?id=" & id, "send", "ok", "T_templet", name & "E", "T_files", "testtemplate",
                  "T_other", "", "T_unit", "6", "T_pic", "", "T_info", "<p>edited</p>")
        Dim html = site.GetPage("/Admin/Member_template_edit.aspx?id=" & id)
        Assert.Contains("value=""" & name & "E""", html)
        Assert.Contains("&lt;p&gt;edited", html)
        ' The delete answers with the template list, which must no longer hold the name.
        Assert.DoesNotContain(name, site.Post("/Admin/Member_templetlist.aspx?action=del", "id", id))
        ' deleting a template leaves its folder: remove the one this test wrote
        Directory.Delete(Path.Combine(Root(), "002_solteTec", "site", "Sitemb", "testtemplate"), True)
    End Sub

    <Fact>
    Public Sub SuccessCaseIsAddedEditedAndDeleted()
        Dim site = New Site().AsAdmin()
        Dim title = Unique("case")
        ' Saving answers with the manage list, so the new row's id is read straight from that
        ' answer.
        Dim html = site.Post("/Admin/case_manger.aspx?action=save", "title", title, "Comment", "c", "siteurl", "http://case.example",
                             "unit", "1", "ontop", "0", "upphoto", "")
        Dim id = Find(html, "<td>(\d+)</td>\s*<td>" & title & "</td>")
        site.Post("/Admin/case_edit.aspx?id=" & id, "send", "ok", "title", title & "E", "Comment", "c", "siteurl", "http://case2.example",
                  "unit", "0", "ontop", "1", "upphoto", "")
        Assert.Contains("http://case2.example", site.GetPage("/Admin/case_manger.aspx"))
        ' delall takes the id as a posted field and answers with the list, which must no longer
        ' hold the case.
        Assert.DoesNotContain(title, site.Post("/Admin/case_manger.aspx?action=delall", "id", id))
    End Sub

    <Fact>
    Public Sub SuccessCaseWithoutTitleIsRefused()
        Dim html = New Site().AsAdmin().Post("/Admin/case_manger.aspx?action=save", "title", "", "siteurl", "http://x", "unit", "1")
        Assert.Contains("请输入成功案例名称", html)
    End Sub

    <Fact>
    Public Sub ChannelFolderThatExistsIsRefused()
        ' C_dir Admin names a folder that already exists under the site, so the add is refused.
        Dim html = New Site().AsAdmin().Post("/Admin/Channel_add.aspx?action=save", "c_name", Unique("dup"), "C_dir", "Admin", "NewsListnum", "20")
        Assert.Contains("频道目录已存在", html)
    End Sub

    <Fact>
    Public Sub ChannelEditWithoutListCountIsRefused()
        ' A list count of 0 is refused when editing channel 1.
        Dim html = New Site().AsAdmin().Post("/Admin/Channel_edit.aspx?id=1", "send", "ok", "c_name", "x", "NewsListnum", "0")
        Assert.Contains("请输入分类列表显示条数", html)
    End Sub

    <Fact>
    Public Sub UnknownChannelActionIsRefused()
        ' An Action value the page does not handle, such as 9, gets the parameter-error text.
        Assert.Contains("参数错误", New Site().AsAdmin().GetPage("/Admin/Channel_action.aspx?Action=9&Id=1"))
    End Sub

    <Fact>
    Public Sub VisitorIsSentToTheLoginFromTheBackOffice()
        ' Without the admin cookie the SQL tag page's heading does not appear, and the login
        ' form's user field does.
        Dim html = New Site().GetPage("/Admin/Admin_SQLTag.aspx")
        Assert.DoesNotContain("SQL标签管理", html)
        Assert.Contains("name=""A_userid""", html)
    End Sub
End Class
