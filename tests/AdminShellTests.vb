Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports Xunit
Imports b2b.Tests.Site

''' <summary>Back-office shell: sign-in, frame, installer, site settings, admin accounts, backup, upgrade (issue 5).</summary>
Public Class AdminShellTests
    ''' <summary>Posts the sign-in form with the security code read off Include/GetCode.aspx (or the code given).</summary>
    Private Shared Function SignIn(ByVal site As Site, ByVal userid As String, ByVal password As String, Optional ByVal code As String = Nothing) As String
        ' The code page is fetched on every call, even when a code is passed in, so this Site
        ' session has loaded it before the login post; a passed code then takes the place of the
        ' one read.
        Dim shown = ReadCode(site)
        ' If(code, shown) falls back only when code is Nothing, so an empty string would be posted
        ' as the code rather than the code read from the page.
        Return site.Post("/Admin/Admin_check.aspx?send=login", "A_userid", userid, "A_pass", password, "lngsafetynumber", If(code, shown))
    End Function

    ''' <summary>Adds an admin through Admin_manager_add (as the seeded super admin) and returns its id from the list.</summary>
    Private Shared Function AddManager(ByVal userid As String, ByVal password As String, ByVal ParamArray roles As String()) As String
        ' Fields are a flat list of alternating names and values, the shape Site.Post takes once
        ' turned into an array; the display name is the userid with a fixed prefix.
        Dim fields As New List(Of String) From {"action", "save", "user", userid, "pass", password, "M_Nmae", "测试" & userid, "Purview", "0"}
        ' Each role adds its own M_Role pair, so several roles post the same field name
        ' repeatedly, as checkboxes in a browser would.
        For Each r In roles : fields.Add("M_Role") : fields.Add(r) : Next
        ' A fresh admin Site is used, so the caller's own session is never signed in or changed by
        ' this helper.
        Dim html = New Site().AsAdmin().Post("/Admin/Admin_manager_add.aspx", fields.ToArray())
        Assert.Contains("网站管理员添加成功", html)
        ' The id comes from the manager table row in the save response; if no row matches,
        ' Groups(1).Value is "", which ManagerIsAddedAndEdited asserts against.
        Return Regex.Match(html, "<td>(\d+)</td><td>" & userid & "</td>").Groups(1).Value
    End Function

    ''' <summary>The name/value pairs a browser would post from the page's first form (text inputs, hidden, checked boxes, textareas).</summary>
    Private Shared Function FormFields(ByVal html As String) As List(Of String)
        Dim fields As New List(Of String)
        ' Only the first form counts; the lazy match with Singleline spans line breaks and stops
        ' at the first closing tag, and a page without a form gives "" and so an empty list.
        Dim form = Regex.Match(html, "<form.*?</form>", RegexOptions.Singleline).Value
        ' Inputs and textareas are matched, with the textarea body captured in group 1; select
        ' elements are not matched, so their values never reach the list.
        For Each m As Match In Regex.Matches(form, "<input\b[^>]*>|<textarea\b[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            ' An element without a name gives "" and is skipped below, as a browser would not post
            ' it.
            Dim name = Regex.Match(m.Value, "name=['""]([^'""]+)['""]").Groups(1).Value
            ' An input with no type attribute gives "" here and is kept, like a text box.
            Dim type = Regex.Match(m.Value, "type=['""](\w+)['""]").Groups(1).Value.ToLower()
            If name = "" OrElse type = "submit" OrElse type = "button" Then Continue For
            ' Unchecked boxes and radios are left out, matching what a browser submits.
            If (type = "checkbox" OrElse type = "radio") AndAlso Not Regex.IsMatch(m.Value, "\schecked\b") Then Continue For
            ' The backreference \1 closes the value on the same quote kind that opened it, so
            ' value="it's" keeps its apostrophe; an input without a value attribute posts "".
            Dim value = If(m.Value.StartsWith("<textarea"), m.Groups(1).Value, Regex.Match(m.Value, "value=(['""])(.*?)\1").Groups(2).Value)
            ' Entities are decoded so the re-post carries raw text, e.g. a shown "a &amp; b" is
            ' posted as "a & b".
            fields.Add(name) : fields.Add(HttpUtility.HtmlDecode(value))
        Next
        Return fields
    End Function

    ''' <summary>
    ''' Replaces the value after a field name in a list built by FormFields, failing the test if the
    ''' name is absent.
    ''' </summary>
    Private Shared Sub SetField(ByVal fields As List(Of String), ByVal name As String, ByVal value As String)
        Dim i = fields.IndexOf(name)
        ' The index must be even so the match is a name and not a value; if a value equal to the
        ' name comes first at an odd index, the assertion fails.
        Assert.True(i >= 0 AndAlso i Mod 2 = 0, "no field " & name)
        ' Only the first occurrence changes; later pairs with the same name keep their values.
        fields(i + 1) = value
    End Sub

    <Fact>
    Public Sub AdminSignsInWithTheFormAndSignsOut()
        Dim site As New Site()
        Dim frame = SignIn(site, "admin", "admin888")
        Assert.Contains("Admin_left.aspx", frame)
        Assert.Contains("Admin_main.aspx", frame)
        Assert.Contains("会员总数", site.GetPage("/Admin/Admin_main.aspx"))
        ' Logging out lands on a page holding the homepage's news heading, per the existing note.
        Assert.Contains("最新商机", site.GetPage("/Admin/Admin_check.aspx?send=logout")) ' /index.html answered by index.aspx
        ' After logout the same session must get the sign-in form back instead of the dashboard.
        Dim after = site.GetPage("/Admin/Admin_main.aspx")
        Assert.DoesNotContain("会员总数", after)
        Assert.Contains("name=""A_userid""", after)
    End Sub

    <Fact>
    Public Sub WrongSecurityCodeIsRefused()
        ' "wrong" replaces the code read from the page, so only the security-code check can refuse
        ' this login.
        Dim html = SignIn(New Site(), "admin", "admin888", "wrong")
        Assert.Contains("安全码不正确", html)
        Assert.DoesNotContain("Admin_main.aspx", html)
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefused()
        Dim html = SignIn(New Site(), "admin", "not-the-password")
        Assert.Contains("用户名或密码错误", html)
        Assert.DoesNotContain("Admin_main.aspx", html)
    End Sub

    <Fact>
    Public Sub FrameShowsMenuAndDashboard()
        Dim site = New Site().AsAdmin()
        ' The url parameter is expected to become the src of the main frame.
        Dim frame = site.GetPage("/Admin/Admin_index.aspx?url=Admin_site_config.aspx")
        Assert.Contains("src=""Admin_left.aspx""", frame)
        Assert.Contains("src=""Admin_site_config.aspx""", frame)
        Dim menu = site.GetPage("/Admin/Admin_left.aspx")
        Assert.Contains("Admin_site_config.aspx", menu)
        Assert.Contains("Admin_manager_add.aspx", menu)
        Dim main = site.GetPage("/Admin/Admin_main.aspx")
        Assert.Contains("会员总数", main)
        ' The seeded admin account appears in the dashboard's table.
        Assert.Contains("<td>admin</td>", main)
    End Sub

    <Fact>
    Public Sub InstallerWalksTheLicenceAndSavesSettings()
        Dim site As New Site()
        Dim licence = site.GetPage("/Install.aspx")
        Assert.Contains("软件使用许可协议", licence)
        Assert.Contains("name='AgreeLicense'", licence)
        ' Agreeing to the licence must lead to the step with the check-code field.
        Assert.Contains("name='CheckCode'", site.Post("/Install.aspx", "AgreeLicense", "Yes"))
        ' The code is read through the same Site, so it belongs to the session that posts it.
        Dim step1 = site.Post("/Install.aspx", "Action", "ChkLogin", "UserName", "admin", "Password", "admin888", "CheckCode", ReadCode(site))
        Dim fields = FormFields(step1)
        ' The original title is kept from the parsed form so the Finally block can post it back.
        Dim title = fields(fields.IndexOf("SiteTitle") + 1)
        Dim newTitle = Unique("安装测试")
        SetField(fields, "SiteTitle", newTitle)
        ' Try/Finally reposts the whole installer form with the old title even when an assertion
        ' fails, so later tests see the original site title.
        Try
            Dim done = site.Post("/Install.aspx", fields.ToArray())
            Assert.Contains("系统安装完成", done)
            Assert.Contains("location='Install.aspx?Action=Stepdel'", done)
            ' Loading the installer again shows the saved title in a single-quoted value
            ' attribute.
            Assert.Contains("value='" & newTitle & "'", site.GetPage("/Install.aspx"))
        Finally
            SetField(fields, "SiteTitle", title)
            site.Post("/Install.aspx", fields.ToArray())
        End Try

        ' The last step deletes the installer itself (and the not-installed flag); both are put back afterwards
        Dim webRoot = IO.Path.Combine(Root(), "002_solteTec", "site")
        ' Both files are read into memory before Stepdel runs; a missing file throws here, before
        ' anything is deleted.
        Dim kept = {"Install.aspx", "NotInsalled.txt"}.ToDictionary(Function(f) f, Function(f) IO.File.ReadAllBytes(IO.Path.Combine(webRoot, f)))
        Try
            ' Stepdel must report deleting the installer and the file must be gone from disk.
            Assert.Contains("删除此安装文件（Install.aspx）成功", site.GetPage("/Install.aspx?Action=Stepdel"))
            Assert.False(IO.File.Exists(IO.Path.Combine(webRoot, "Install.aspx")))
        Finally
            ' The saved bytes are written back whether or not the assertions passed, so the
            ' installer exists for later runs.
            For Each f In kept
                IO.File.WriteAllBytes(IO.Path.Combine(webRoot, f.Key), f.Value)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub SiteConfigurationIsSaved()
        Dim site = New Site().AsAdmin()
        Dim fields = FormFields(site.GetPage("/Admin/Admin_site_config.aspx"))
        ' Random.Next excludes its upper bound, so the number is 10000000 to 99999998, always
        ' eight digits, e.g. "010-12345678"; the phone is not restored afterwards.
        Dim tel = "010-" & New Random().Next(10000000, 99999999)
        SetField(fields, "C_cityTel", tel)
        Assert.Contains("网站配置保存成功", site.Post("/Admin/Admin_site_config.aspx", fields.ToArray()))
        Assert.Contains("value=""" & tel & """", site.GetPage("/Admin/Admin_site_config.aspx"))
    End Sub

    <Fact>
    Public Sub CopyrightTextsAreSaved()
        Dim site = New Site().AsAdmin()
        Dim fields = FormFields(site.GetPage("/Admin/Admin_site_copyright.aspx"))
        ' The current law text is captured so the Finally block can restore it.
        Dim original = fields(fields.IndexOf("C_Law") + 1)
        Dim law = Unique("法律声明测试")
        SetField(fields, "C_Law", law)
        Try
            Assert.Contains("网站配置成功", site.Post("/Admin/Admin_site_copyright.aspx", fields.ToArray()))
            Assert.Contains(law, site.GetPage("/Admin/Admin_site_copyright.aspx"))
        Finally
            SetField(fields, "C_Law", original)
            site.Post("/Admin/Admin_site_copyright.aspx", fields.ToArray())
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseIsBackedUpAndRestored()
        Dim site = New Site().AsAdmin()
        Assert.Contains("bak_file", site.GetPage("/Admin/Admin_Backup_data.aspx"))
        ' The backup file path carries the literal $dataname token as posted; restore names the
        ' same path as the backup step.
        Assert.Contains("数据库备份成功", site.Post("/Admin/Admin_Backup_data.aspx?act=backup", "databasename", "b2b", "bak_file", "App_Data/$dataname-AdminShellTests.bak"))
        Assert.Contains("数据库恢复成功", site.Post("/Admin/Admin_Backup_data.aspx?act=restore", "databasename", "b2b", "bak_file", "App_Data/$dataname-AdminShellTests.bak"))
        ' The dashboard must still render after the database is restored.
        Assert.Contains("会员总数", site.GetPage("/Admin/Admin_main.aspx"))
    End Sub

    <Fact>
    Public Sub ManagerIsAddedAndEdited()
        Dim userid = Unique("m")
        ' The manager starts with the single role Info.
        Dim id = AddManager(userid, "secret1", "Info")
        Assert.NotEqual("", id)
        Dim site = New Site().AsAdmin()
        Dim form = site.GetPage("/Admin/Admin_manager_edit.aspx?id=" & id)
        ' The edit form marks the existing Info role as checked.
        Assert.Contains("value=""Info"" checked", form)
        ' The update posts an empty pass and two M_Role pairs, Info and Vote.
        Dim saved = site.Post("/Admin/Admin_manager_edit.aspx?id=" & id, "action", "up", "M_Nmae", "改名" & userid, "Purview", "0", "pass", "", "M_Role", "Info", "M_Role", "Vote")
        Assert.Contains("修改成功", saved)
        Dim list = site.GetPage("/Admin/Admin_manager_add.aspx")
        Assert.Contains("<td>" & userid & "</td><td>改名" & userid & "</td>", list)
        ' The listing shows both roles joined by a comma.
        Assert.Contains("Info,Vote", list)
    End Sub

    <Fact>
    Public Sub ManagerChangesOwnPassword()
        Dim userid = Unique("p")
        AddManager(userid, "oldpass1", "System")
        ' A new Site signs in as the new manager, separate from the admin session used by
        ' AddManager.
        Dim site As New Site()
        Assert.Contains("Admin_main.aspx", SignIn(site, userid, "oldpass1"))
        ' The new password is posted twice, in A_passA and A_passB, alongside the old one.
        Dim html = site.Post("/Admin/Admin_manager_password.aspx", "_send", "modify", "A_oldpass", "oldpass1", "A_passA", "newpass2", "A_passB", "newpass2")
        Assert.Contains("密码修改成功", html)
        ' Each later sign-in uses a fresh Site, so the old password must fail and the new one
        ' succeed.
        Assert.Contains("用户名或密码错误", SignIn(New Site(), userid, "oldpass1"))
        Assert.Contains("Admin_main.aspx", SignIn(New Site(), userid, "newpass2"))
    End Sub

    <Fact>
    Public Sub AdminWithoutPurviewIsRefused()
        Dim userid = Unique("r")
        AddManager(userid, "secret1", "Info")
        Dim pass = Site.Md5(userid, "secret1")
        Dim browser As New Site()
        ' The admin cookie is built by hand instead of signing in: A_Login is the userid followed
        ' by the Site.Md5 value, and A_Role carries only Info.
        browser.SetCookie("AdminLogin", "A_userid=" & userid & "&A_Login=" & userid & pass & "&A_menber=1&A_pass=" & pass & "&A_Role=Info&A_Purview=0")
        Dim html = browser.GetPage("/Admin/Admin_site_config.aspx")
        Assert.Contains("对不起，你没有此项操作的权限", html)
        ' The config field name must be absent, showing the settings form was not rendered.
        Assert.DoesNotContain("C_cityname", html)
    End Sub

    <Fact>
    Public Sub UpgradeRunsTheSchema()
        ' An anonymous upgrade post must not reach the completion message.
        Assert.DoesNotContain("升级完成", New Site().Post("/Upgrade.aspx", "Action", "Upgrade"))
        Dim site = New Site().AsAdmin()
        Assert.Contains("name=""Action"" value=""Upgrade""", site.GetPage("/Upgrade.aspx"))
        Assert.Contains("升级完成", site.Post("/Upgrade.aspx", "Action", "Upgrade"))
        ' AsAdmin is applied again on the same Site before checking that the seeded admin is still
        ' listed after the schema runs.
        Assert.Contains("<td>admin</td>", site.AsAdmin().GetPage("/Admin/Admin_main.aspx"))
    End Sub
End Class
