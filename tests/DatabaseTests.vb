Imports Xunit

''' <summary>The database layer as the pages use it: SQL Server's case-insensitive names and text compare.</summary>
Public Class DatabaseTests
    <Fact>
    Public Sub AdminNameMatchesWithoutCase()
        ' CheckAdminLogin looks the cookie's user name up with M_Userid='ADMIN'; SQL Server matches it to admin
        Dim site = New Site()
        Dim pass = Site.Md5("admin", "admin888")
        site.SetCookie("AdminLogin", "A_userid=ADMIN&A_Login=ADMIN" & pass & "&A_menber=1&A_pass=" & pass)
        Assert.Contains("name=""C_cityTel""", site.GetPage("/Admin/Admin_site_config.aspx"))
    End Sub
End Class
