Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit
Imports b2b.Tests.Site

''' <summary>Admin/SQLPlus.aspx: the super admin's SQL console (SqlClient, through the TDS stand-in stubs/tds).</summary>
Public Class SqlPlusTests
    ''' <summary>Runs a batch as the browser does: GET the page, post its view state back with TextArea1 and btnSubmit.</summary>
    Friend Shared Function Run(ByVal site As Site, ByVal sql As String) As String
        ' The fresh GET supplies the view state and event validation that this post echoes back;
        ' Hidden decodes them and the form encoding re-encodes them.
        Dim html = site.GetPage("/Admin/SQLPlus.aspx")
        ' Sending btnSubmit with its caption is how the page knows which button was pressed, so
        ' its click handler runs the batch.
        Return site.Post("/Admin/SQLPlus.aspx", "__VIEWSTATE", Hidden(html, "__VIEWSTATE"),
                         "__EVENTVALIDATION", Hidden(html, "__EVENTVALIDATION"), "TextArea1", sql, "btnSubmit", "执行")
    End Function

    Friend Shared Function Grid(ByVal html As String) As String
        ' The lazy match ends at the grid's first closing table tag; a page without GridView1
        ' yields an empty string.
        Return Regex.Match(html, "<table[^>]*id=""GridView1"".*?</table>", RegexOptions.Singleline).Value
    End Function

    Private Shared Function Message(ByVal html As String) As String
        ' An empty result means the page reported no message, whether the span is blank or absent.
        Return WebUtility.HtmlDecode(Regex.Match(html, "<span id=""lblMessage"">(.*?)</span>", RegexOptions.Singleline).Groups(1).Value)
    End Function

    <Fact>
    Public Sub SelectShowsItsRowsInTheGrid()
        Dim html = Run(New Site().AsAdmin(), "select M_Userid from Asean_admin")
        Assert.Equal("", Message(html))
        Assert.Contains("<td>admin</td>", Grid(html))
    End Sub

    <Fact>
    Public Sub UpdateChangesData()
        Dim site = New Site().AsAdmin()
        Dim user = Unique("sqlplus")
        ' A Unique Userid keeps this test's rows apart from other tests and runs, so the later
        ' select sees only its own row.
        Run(site, "insert into Asean_Notepad (Userid, title) values ('" & user & "', 'before')")
        Run(site, "update Asean_Notepad set title = 'after' where Userid = '" & user & "'")
        Dim rows = Grid(Run(site, "select title from Asean_Notepad where Userid = '" & user & "'"))
        Assert.Contains("<td>after</td>", rows)
        Assert.DoesNotContain("before", rows)
    End Sub

    <Fact>
    Public Sub BatchAnswersEachStatementSoItsQueryShowsRows()
        Dim user = Unique("batch")
        ' The semicolon inside the quoted literal must not split the batch; the select after the
        ' insert must still return its row to the grid.
        Dim html = Run(New Site().AsAdmin(), "insert into Asean_Notepad (Userid, title) values ('" & user & "', 'one;two'); select top 2 title from Asean_Notepad where Userid = '" & user & "'")
        Assert.Equal("", Message(html))
        Assert.Contains("<td>one;two</td>", Grid(html))
    End Sub

    <Fact>
    Public Sub BadStatementShowsItsError()
        Dim html = Run(New Site().AsAdmin(), "selec M_Userid from Asean_admin")
        ' A failed statement shows no grid at all.
        Assert.Contains("syntax error", Message(html))
        Assert.Equal("", Grid(html))
    End Sub

    <Fact>
    Public Sub VisitorIsSentToTheLogin()
        Dim html = New Site().GetPage("/Admin/SQLPlus.aspx")
        ' Without the admin cookie the page serves the login form instead of the console.
        Assert.DoesNotContain("TextArea1", html)
        Assert.Contains("name=""A_userid""", html)
    End Sub
End Class
