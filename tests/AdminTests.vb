Imports Xunit

Public Class AdminTests
    <Fact>
    Public Sub LoginPageShowsItsForm()
        ' An anonymous request to the admin index must render the sign-in fields and post them to
        ' the login check.
        Dim html = New Site().GetPage("/Admin/index.aspx")
        Assert.Contains("name=""A_userid""", html)
        Assert.Contains("name=""A_pass""", html)
        Assert.Contains("Admin_check.aspx?send=login", html)
    End Sub
End Class
