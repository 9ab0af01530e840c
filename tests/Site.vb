Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>A browser session on the started site: keeps its cookies, posts forms, reads pages as UTF-8.</summary>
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

    ''' <summary>Signs in as a member with the cookie user_login.aspx sets (the member must exist).</summary>
    Public Function AsMember(ByVal userid As String) As Site
        SetCookie("MemberLogin", "Dallerio_login=True&Dallerio_userid=" & userid & "&sms_Userid=" & userid)
        Return Me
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
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To fields.Length - 1 Step 2
            pairs.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Dim html = Read(client.PostAsync(BaseUrl & path, New FormUrlEncodedContent(pairs)).Result)
        If html.Contains(CompilerFlake) Then html = Read(client.PostAsync(BaseUrl & path, New FormUrlEncodedContent(pairs)).Result)
        Return html
    End Function

    Private Const CompilerFlake As String = "Process must exit before requested information can be determined"
    ' After the site restarts itself (Admin_site_config), Mono's first request now and then never answers
    Private Const RestartFlake As String = "504 Gateway Time-out"

    Private Shared Function Read(ByVal response As HttpResponseMessage) As String
        Return Encoding.UTF8.GetString(response.Content.ReadAsByteArrayAsync().Result)
    End Function
End Class
