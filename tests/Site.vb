Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>A browser session on the started site: keeps its cookies, posts forms, reads pages as UTF-8.
''' Its Shared helpers (Unique, Find, RowOf, Hidden, Png, Root, MailTo, SetLevel, ReadCode) read unqualified where a file has <c>Imports b2b.Tests.Site</c>.</summary>
Public Class Site
    Public Shared ReadOnly BaseUrl As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("B2B_PORT"), "8080")
    Public ReadOnly Cookies As New CookieContainer()
    Private ReadOnly client As HttpClient

    Public Sub New()
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = True})
        client.Timeout = TimeSpan.FromMinutes(3)
    End Sub

    ''' <summary>Signs in as the seeded administrator (admin / admin888) with the cookie Admin_check.aspx sets.</summary>
    Public Function AsAdmin() As Site
        Dim pass = Md5("admin", "admin888")
        SetCookie("AdminLogin", "A_userid=admin&A_Login=admin" & pass & "&A_menber=1&A_pass=" & pass & "&A_Role=all&A_Purview=True")
        Return Me
    End Function

    ''' <summary>Signs in as a member with the cookie user_login.aspx sets (the member must exist, by default with MemberCentreTests.Password).</summary>
    Public Function AsMember(ByVal userid As String, Optional ByVal password As String = MemberCentreTests.Password) As Site
        SetCookie("MemberLogin", "Dallerio_login=True&Dallerio_userid=" & userid & "&sms_Userid=" & userid & "&Dallerio_pass=" & Md5(userid, password))
        Return Me
    End Function

    ''' <summary>Signs in through user/login.aspx as a browser does, with the security code read off the captcha image.</summary>
    Public Function Login(ByVal userid As String, ByVal password As String) As String
        Return PostFrom("/user/login.aspx", "send", "login", "Checkcode", ReadCode(Me), "Userid", userid, "UserPWD", password, "url", "")
    End Function

    ''' <summary>
    ''' Loads the security code image in the site's session and reads it as a person would: GetCode draws each digit
    ''' at x = 2 + 12 * position, so each 12-pixel column is compared with the ten digits drawn the same way.
    ''' </summary>
    Public Shared Function ReadCode(ByVal site As Site) As String
        Dim bytes As Byte()
        Using client As New HttpClient(New HttpClientHandler With {.CookieContainer = site.Cookies})
            bytes = client.GetByteArrayAsync(Site.BaseUrl & "/Include/GetCode.aspx").Result
        End Using
        Dim code = ""
        Using img As New Bitmap(New IO.MemoryStream(bytes)), f As New Font(FontFamily.GenericSansSerif, 14, FontStyle.Bold, GraphicsUnit.Pixel)
            For i = 0 To img.Width \ 12 - 1
                Dim best = 0, bestDiff = Integer.MaxValue
                For d = 0 To 9
                    Using t As New Bitmap(img.Width, img.Height), g = Graphics.FromImage(t)
                        g.Clear(Color.White)
                        g.DrawString(d.ToString(), f, Brushes.Black, 2 + i * 12, 1)
                        Dim diff = 0
                        For x = i * 12 To Math.Min(i * 12 + 13, img.Width - 1)
                            For y = 0 To img.Height - 1
                                diff += Math.Abs(CInt(img.GetPixel(x, y).R) - CInt(t.GetPixel(x, y).R))
                            Next
                        Next
                        If diff < bestDiff Then best = d : bestDiff = diff
                    End Using
                Next
                code &= best.ToString()
            Next
        End Using
        Return code
    End Function

    Public Sub SetCookie(ByVal name As String, ByVal value As String)
        Cookies.Add(New Uri(BaseUrl), New Cookie(name, value, "/"))
    End Sub

    ''' <summary>The password hash the site stores (AppFun.MD5Encrypt(password, userid)).</summary>
    Public Shared Function Md5(ByVal userid As String, ByVal password As String) As String
        Dim hash = System.Security.Cryptography.MD5.Create().ComputeHash(Encoding.Unicode.GetBytes(userid.ToLower() & password))
        Return String.Concat(hash.Select(Function(b) b.ToString("X")))
    End Function

    Public Function GetPage(ByVal path As String) As String
        Dim html = Read(client.GetAsync(BaseUrl & path).Result)
        ' Mono's page compiler now and then fails a first compile, and a restart can hang a request; the next one works
        If html.Contains(CompilerFlake) OrElse html.Contains(RestartFlake) Then html = Read(client.GetAsync(BaseUrl & path).Result)
        Return html
    End Function

    Public Function Post(ByVal path As String, ByVal ParamArray fields As String()) As String
        Dim response = client.PostAsync(BaseUrl & path, New FormUrlEncodedContent(Pairs(fields))).Result
        Dim html = Read(response)
        ' as GetPage; a post caught by the site's own restart (a saved setting, a new tag DLL) ends in Mono's 500
        If html.Contains(CompilerFlake) OrElse response.StatusCode = HttpStatusCode.InternalServerError Then html = Read(client.PostAsync(BaseUrl & path, New FormUrlEncodedContent(Pairs(fields))).Result)
        Return html
    End Function

    ''' <summary>Posts a form from the page itself (with the Referer a browser sends; some pages refuse outside posts), following redirects.</summary>
    Public Function PostFrom(ByVal path As String, ByVal ParamArray fields As String()) As String
        Return Send(New HttpRequestMessage(HttpMethod.Post, BaseUrl & path) With {.Content = New FormUrlEncodedContent(Pairs(fields))}, True)
    End Function

    ''' <summary>Posts an ASP.NET form back (view state of a fresh GET) with one optional file, pressing the given button.</summary>
    Public Function PostBack(ByVal path As String, ByVal button As String, ByVal fields As String(), Optional ByVal fileField As String = Nothing,
                             Optional ByVal fileName As String = Nothing, Optional ByVal fileBytes As Byte() = Nothing) As String
        Dim page = GetPage(path)
        Dim content As New MultipartFormDataContent()
        For Each name In {"__VIEWSTATE", "__EVENTVALIDATION"}
            Dim m = Regex.Match(page, "id=""" & name & """ value=""([^""]*)""")
            If m.Success Then content.Add(New StringContent(m.Groups(1).Value), name)
        Next
        For i = 0 To fields.Length - 1 Step 2
            content.Add(New StringContent(fields(i + 1), Encoding.UTF8), fields(i))
        Next
        If fileField IsNot Nothing Then content.Add(New ByteArrayContent(fileBytes), fileField, fileName)
        content.Add(New StringContent("ok"), button)
        Return Send(New HttpRequestMessage(HttpMethod.Post, BaseUrl & path) With {.Content = content}, True)
    End Function

    ''' <summary>The redirect target of a GET (not followed), or "".</summary>
    Public Function Location(ByVal path As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, BaseUrl & path), False)
    End Function

    ''' <summary>Sends the request with its own URL as Referer: the page read, or (not following) the redirect target.</summary>
    Private Function Send(ByVal request As HttpRequestMessage, ByVal follow As Boolean) As String
        request.Headers.Referrer = request.RequestUri
        Using http As New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = follow})
            Dim response = http.SendAsync(request).Result
            If Not follow Then Return If(response.Headers.Location Is Nothing, "", response.Headers.Location.ToString())
            Return Read(response)
        End Using
    End Function

    Private Const CompilerFlake As String = "Process must exit before requested information can be determined"
    ' After the site restarts itself (Admin_site_config), Mono's first request now and then never answers
    Private Const RestartFlake As String = "504 Gateway Time-out"

    Private Shared Function Read(ByVal response As HttpResponseMessage) As String
        Return Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result)
    End Function

    Private Shared Function Pairs(ByVal fields As String()) As List(Of KeyValuePair(Of String, String))
        Dim list As New List(Of KeyValuePair(Of String, String))
        For i = 0 To fields.Length - 1 Step 2
            list.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return list
    End Function

    ' ---------- shared helpers ----------

    ''' <summary>The prefix and 8 random hex digits: a name no other test or run uses.</summary>
    Public Shared Function Unique(Optional ByVal prefix As String = "") As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>First group of pattern in html; fails the test when it is not there.</summary>
    Public Shared Function Find(ByVal html As String, ByVal pattern As String) As String
        Dim m = Regex.Match(html, pattern, RegexOptions.Singleline)
        Assert.True(m.Success, "not found: " & pattern)
        Return m.Groups(1).Value
    End Function

    ''' <summary>The table row (up to its closing tag) that holds text.</summary>
    Public Shared Function RowOf(ByVal html As String, ByVal text As String) As String
        Dim at = html.IndexOf(text, Math.Max(0, html.IndexOf("<th>")))
        Assert.True(at >= 0, "not listed: " & text)
        Dim start = html.LastIndexOf("<tr>", at)
        Return html.Substring(start, html.IndexOf("</tr>", at) - start)
    End Function

    ''' <summary>The decoded value of the hidden field with the id (view state and the like).</summary>
    Public Shared Function Hidden(ByVal html As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(html, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>A small valid PNG (20x10, red).</summary>
    Public Shared Function Png() As Byte()
        Return Convert.FromBase64String("iVBORw0KGgoAAAANSUhEUgAAABQAAAAKCAIAAAA7N+mxAAAAFUlEQVR4nGP4z8BANiJf56jmEaMZADFExzl02osRAAAAAElFTkSuQmCC")
    End Function

    ''' <summary>The project's folder (where build.sh is).</summary>
    Public Shared Function Root() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        While dir IsNot Nothing AndAlso Not File.Exists(Path.Combine(dir, "build.sh"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return dir
    End Function

    ''' <summary>Headers and decoded body of the newest mail the site sent to (or copied to) the address (.run/mail/new), or Nothing.</summary>
    Public Shared Function MailTo(ByVal address As String) As String
        Dim box = Path.Combine(Root(), ".run", "mail", "new")
        For i = 1 To 20
            For Each f In New DirectoryInfo(box).GetFiles().OrderByDescending(Function(x) x.LastWriteTime)
                Dim raw = File.ReadAllText(f.FullName)
                Dim split = raw.IndexOf(vbLf & vbLf)
                If split < 0 Then Continue For
                Dim head = raw.Substring(0, split), body = raw.Substring(split + 2)
                If Not Regex.IsMatch(head, "^(To|Cc):.*" & Regex.Escape(address), RegexOptions.Multiline Or RegexOptions.IgnoreCase) Then Continue For
                If head.Contains("base64") Then body = Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Replace(body, "\s", "")))
                Return head & vbLf & body
            Next
            Threading.Thread.Sleep(250)
        Next
        Return Nothing
    End Function

    ''' <summary>The administrator finds the member in the member list and sets its level (M_Habitus).</summary>
    Public Shared Sub SetLevel(ByVal userid As String, ByVal level As Integer)
        Dim admin = New Site().AsAdmin()
        Dim id = Find(admin.Post("/Admin/Member_manage.aspx?usertype=3", "keyword", userid), "Member_manage_set\.aspx\?id=(\d+)")
        Assert.Contains("会员级别修改成功", admin.Post("/Admin/Member_manage_set.aspx?action=up", "id", id, "M_Habitus", CStr(level)))
    End Sub
End Class
