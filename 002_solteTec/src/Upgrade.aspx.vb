Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text

''' <summary>
''' Admin-only page that walks an operator through a one-time database upgrade. Page_Load dispatches
''' on the Action value: the instruction form from Main posts Action=Upgrade, DoUpgrade runs the
''' embedded SQL script and shows the result page, and that page's delete button requests Action=Del
''' so the page can remove its own file.
''' </summary>
Public Class Upgrade
    Inherits solteTec.SafePage

    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Called before any HTML is written, so every branch below is gated by this admin check.
        AppFun.CheckAdminLogin()
        ' Raised so that a long run of script batches is not cut off by the request time limit.
        Server.ScriptTimeout = 9999999
        Response.Write("<html>" & vbCrLf)
        Response.Write("<head>" & vbCrLf)
        Response.Write("<title>" & APPCONST.SiteName & "数据库升级程序</title>" & vbCrLf)
        Response.Write("<meta http-equiv=""Content-Type"" content=""text/html; charset=gb2312"">" & vbCrLf)
        Response.Write("<link href=""" & APPCONST.ManagePath & "/inc/Admin_STYLE.CSS"" rel=""stylesheet"" type=""text/css"">" & vbCrLf)
        Response.Write("</head>" & vbCrLf)
        Response.Write("<body>" & vbCrLf)
        ' Request("Action") searches the query string as well as the form, so both the posted
        ' hidden field and the delete button's URL arrive here.
        Dim action As Object = Trim(Request("Action"))
        ' Only the exact strings "Upgrade" and "Del" pick a branch; a missing, empty or unknown
        ' value shows the instruction page.
        Select Case action
            Case "Upgrade" : Call DoUpgrade()
            Case "Del" : Call Del()
            Case Else : Call Main()
        End Select
        ' Written after whichever branch ran, since each branch writes only body content.
        Response.Write("</body></html>")
    End Sub

    ''' <summary>
    ''' Renders the instruction page; its only form posts back to this page with the hidden Action
    ''' field set so that the next request runs DoUpgrade.
    ''' </summary>
    Sub Main()
        Response.Write("<table width=""700""  border=""0"" align=""center"" cellpadding=""1"" cellspacing=""1"" class=""border"">" & vbCrLf)
        Response.Write("  <form name=""myform"" method=""post"" action=""Upgrade.aspx"">" & vbCrLf)
        Response.Write("  <tr align=""center"">" & vbCrLf)
        Response.Write("    <td height=""25""><font size='5pt'><strong>" & APPCONST.SiteName & "数据库升级程序</strong></font></td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  <tr align=""center"" >" & vbCrLf)
        Response.Write("    <td>" & APPCONST.SiteVer & "</td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  <tr>" & vbCrLf)
        Response.Write("    <td height=""60"" align=right>" & vbCrLf)
        Response.Write("      <table width=""100%"" height=""60"" border=""0"" cellpadding=""0"" cellspacing=""0"" style=""border-bottom: 1px solid #999999;"">" & vbCrLf)
        Response.Write("        <tr>" & vbCrLf)
        Response.Write("          <td>" & vbCrLf)
        Response.Write("            <strong>适合版本：</strong><br>" & vbCrLf)
        Response.Write("            &nbsp;&nbsp;本升级程序适用于官方发布版本" & APPCONST.SiteName & " ASP版 到 ASP.NET 的升级。 <br>" & vbCrLf)
        Response.Write("            <strong>操作步骤：</strong><br>" & vbCrLf)
        Response.Write("            &nbsp;&nbsp;升级前请一定要认真仔细的阅读下面的操作步骤及注意事项！！！" & vbCrLf)
        Response.Write("          </td>" & vbCrLf)
        Response.Write("          <td align=""right"" width=""200"" Height=""80"" background=""" & APPCONST.SiteUrl & "/" & APPCONST.SiteLogo & """>&nbsp;</td>" & vbCrLf)
        Response.Write("        </tr>" & vbCrLf)
        Response.Write("      </table>")
        Response.Write("    </td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  <tr class=""tdbg"">" & vbCrLf)
        Response.Write("    <td valign=""top "">" & vbCrLf)
        Response.Write("      <table width=""90%"" align=""center"" height=""250"" border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf)
        Response.Write("        <tr>" & vbCrLf)
        Response.Write("          <td valign=""top "">" & vbCrLf)
        Response.Write("            确定已了解下面的内容后，单击[下一步]继续。" & vbCrLf)
        Response.Write("            <textarea style='width:680px;height:200px' style=""font-size: 9pt;"" readonly>")
        Response.Write(" ●升级步骤：" & vbCrLf)
        Response.Write(" 1、将本文件（Upgrade.aspx）复制系统根目录下。" & vbCrLf)
        Response.Write(" 2、在浏览器中输入本文件的地址，如http://localhost/Upgrade.aspx，运行本程序。" & vbCrLf)
        Response.Write(" 3、认真阅读本说明后点" & ChrW(&H201C) & "下一步" & ChrW(&H201D) & "，开始升级操作。" & vbCrLf)
        Response.Write(" ●注意事项：" & vbCrLf)
        Response.Write(" 1、本升级程序只适用于官方发布版本的数据库升级，不适用于其他修改版或美化版的升级工作。" & vbCrLf)
        Response.Write(" 2、若您是直接在服务器进行升级，则操作成功完成后，一定要删除此文件！以免带来安全隐患。")
        Response.Write("</textarea>" & vbCrLf)
        Response.Write("          </td>" & vbCrLf)
        Response.Write("        </tr>" & vbCrLf)
        Response.Write("      </table>")
        Response.Write("      <hr>" & vbCrLf)
        Response.Write("      <table width=""100%"" height=""30"" border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf)
        Response.Write("        <tr>" & vbCrLf)
        Response.Write("          <td align=""center"">" & vbCrLf)
        ' This hidden value is what routes the submit to DoUpgrade in Page_Load.
        Response.Write("            <input type=""hidden"" name=""Action"" value=""Upgrade"">" & vbCrLf)
        Response.Write("            <input name=""Submit"" type=""submit"" value="" 下一步 "">" & vbCrLf)
        Response.Write("          </td>" & vbCrLf)
        Response.Write("        </tr>" & vbCrLf)
        Response.Write("      </table>")
        Response.Write("    </td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  </form>" & vbCrLf)
        Response.Write("</table>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Reads the SQL script embedded in this assembly, cuts it into batches at lines holding only
    ''' GO, executes each non-blank batch in order through DBMS.ExecNonQuery, and then renders the
    ''' success page.
    ''' </summary>
    Sub DoUpgrade()
        Dim thisAssembly As Type = GetType(Upgrade)
        ' The resource name is built from this class's namespace plus ".Upgrade.sql". If no
        ' resource has exactly that name, GetManifestResourceStream returns Nothing and the
        ' StreamReader constructor below throws.
        Dim resourcePath As String = thisAssembly.Namespace & ".Upgrade.sql"
        Dim resStream As Stream = thisAssembly.Assembly.GetManifestResourceStream(resourcePath)
        ' Encoding.Default is the server's ANSI code page, so the embedded script must be saved in
        ' that encoding for non-ASCII text to survive.
        Dim reader As StreamReader = New StreamReader(resStream, System.Text.Encoding.Default)
        Dim sql As String = reader.ReadToEnd
        reader.Close()
        resStream.Close()

        ' The appended GO makes sure the text after the script's last separator also ends in a
        ' match; without it those trailing statements would never be executed.
        sql += vbCrLf & "GO" & vbCrLf
        '执行SQL
        Dim lastMatch As Integer = 0
        ' Multiline lets ^ and $ match at each line boundary, so only a line made up of GO alone
        ' (any case, surrounding whitespace allowed) separates batches. Because \s also matches
        ' line breaks, a match may also swallow neighbouring blank lines, which adds only
        ' whitespace.
        Dim sqlMatch As Match = Regex.Match(sql, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        While sqlMatch.Success
            ' Each batch is the text from the end of the previous separator to the start of this
            ' one. For the lines "A", "GO", "B" plus the appended GO, the first batch is "A" with
            ' its line break, and the second starts just after the first GO line and holds "B".
            Dim sqlBlock = sql.Substring(lastMatch, sqlMatch.Index - lastMatch)
            ' Whitespace-only blocks are skipped, such as the gap before a leading GO, between
            ' consecutive GO lines, or before the appended GO when the script already ends with
            ' one.
            If Not String.IsNullOrEmpty(Trim(sqlBlock)) Then
                ' There is no error handling here, so an exception from one batch leaves
                ' DoUpgrade: later batches do not run and the result page is not written.
                DBMS.ExecNonQuery(sqlBlock, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockReadOnly)
            End If
            ' Moves past the separator so that the GO line is not sent as part of the next batch.
            lastMatch = sqlMatch.Index + sqlMatch.Length
            sqlMatch = sqlMatch.NextMatch()
        End While

        ' Reached only after every batch has executed without an exception.
        Call WriteResultInfo()
    End Sub

    ''' <summary>
    ''' Renders the completion page. Its delete button navigates to Action=Del as a GET request,
    ''' which Page_Load also picks up through Request("Action").
    ''' </summary>
    Sub WriteResultInfo()
        Response.Write("<table id=""Success_Table"" width=""700"" border=""0"" align=""center"" cellpadding=""1"" cellspacing=""1"" class=""border"">" & vbCrLf)
        Response.Write("  <form name=""myform"" method=""post"" action=""Upgrade.aspx"">" & vbCrLf)
        Response.Write("  <tr align=""center"">" & vbCrLf)
        Response.Write("    <td height=""25""><font size='5pt'><strong>" & APPCONST.SiteName & "数据库升级程序</strong></font></td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  <tr align=""center"" >" & vbCrLf)
        Response.Write("    <td>" & APPCONST.SiteVer & "</td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  <tr>" & vbCrLf)
        Response.Write("    <td height=""60"" align=right>" & vbCrLf)
        Response.Write("      <table width=""100%"" height=""60"" border=""0"" cellpadding=""0"" cellspacing=""0"" style=""border-bottom: 1px solid #999999;"">" & vbCrLf)
        Response.Write("        <tr>" & vbCrLf)
        Response.Write("          <td>" & vbCrLf)
        Response.Write("            <strong>升级完成：</strong><br>" & vbCrLf)
        Response.Write("            &nbsp;&nbsp;成功将" & APPCONST.SiteName & " ASP 版的数据库升级至 ASP.NET 版！</font><br>" & vbCrLf)
        Response.Write("          </td>" & vbCrLf)
        Response.Write("          <td align=""right"" width=""180"" background=""" & APPCONST.SiteUrl & "/" & APPCONST.SiteLogo & """>&nbsp;</td>" & vbCrLf)
        Response.Write("        </tr>" & vbCrLf)
        Response.Write("      </table>")
        Response.Write("    </td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  <tr class=""tdbg"">" & vbCrLf)
        Response.Write("    <td>" & vbCrLf)
        Response.Write("      <table width=""90%"" align=""center"" height=""350"" border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf)
        Response.Write("        <tr>" & vbCrLf)
        Response.Write("          <td valign=""top"">" & vbCrLf)
        Response.Write("            <br>" & vbCrLf)
        Response.Write("            恭喜您，成功将" & APPCONST.SiteName & " ASP 版的数据库升级至 .NET 版！！！<br>" & vbCrLf)
        Response.Write("            共耗时：<span id=""Info_Timer""></span>秒。<br>" & vbCrLf)
        Response.Write("            <font color=red>若您是直接在服务器进行升级，则请立即删除此文件！以免带来安全隐患。</font><br><br>" & vbCrLf)
        Response.Write("          </td>" & vbCrLf)
        Response.Write("        </tr>" & vbCrLf)
        Response.Write("      </table>")
        Response.Write("      <hr>" & vbCrLf)
        Response.Write("      <table width=""100%"" height=""30"" border=""0"" cellpadding=""0"" cellspacing=""0"">" & vbCrLf)
        Response.Write("        <tr>" & vbCrLf)
        Response.Write("          <td align=""center"">" & vbCrLf)
        Response.Write("            <input type=""hidden"" name=""Action"" value=""SelectDatabase"">" & vbCrLf)
        Response.Write("            <input name=""delfile"" type=""button"" value="" 删除此程序 "" onclick=""location='Upgrade.aspx?Action=Del'"">" & vbCrLf)
        Response.Write("            <input name=""close"" type=""button"" value="" 关闭此窗口 "" onclick=""javascript:onclick=window.close()"">" & vbCrLf)
        Response.Write("          </td>" & vbCrLf)
        Response.Write("        </tr>" & vbCrLf)
        Response.Write("      </table>")
        Response.Write("    </td>" & vbCrLf)
        Response.Write("  </tr>" & vbCrLf)
        Response.Write("  </form>" & vbCrLf)
        Response.Write("</table>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, a failure in MapPath, Exists or Delete is recorded in Err instead
    ''' of being thrown, and is then reported together with its description.
    ''' </summary>
    Sub Del()
        On Error Resume Next
        ' MapPath resolves the name against the current request's folder, so this targets the
        ' Upgrade.aspx file next to this page.
        If File.Exists(Server.MapPath("Upgrade.aspx")) = True Then

            File.Delete(Server.MapPath("Upgrade.aspx"))
        End If
        ' If the file was already gone, nothing failed and the success message is still written.
        If Err.Number <> 0 Then
            Response.Write("<li>删除升级程序（Upgrade.aspx）失败，错误原因：" & Err.Description & "<br>请使用FTP删除此文件。")
            Err.Clear()
        Else

            Response.Write("<li>删除升级程序（Upgrade.aspx）成功！</li>")
        End If
    End Sub

    ''' <summary>
    ''' Closes the shared DBMS connection that DoUpgrade used to run the batches.
    ''' </summary>
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub

End Class
