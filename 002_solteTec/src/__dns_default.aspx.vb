Imports System
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Public Class dns_default : Inherits SafePage
    ''标准域名解析连接
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim companyID As Object, cName As Object
        Dim pattern As Object, myDns As Object, strPath As Object
        pattern = "(www\.)?(\w+)" & AppConst.SiteDns.Replace(".", "\.")
        myDns = Request.Url.OriginalString
        ' The match is not anchored and runs on the full original URL, so the first matching part
        ' anywhere in it is used.
        Dim regMatch As Match = Regex.Match(myDns, pattern, RegexOptions.IgnoreCase)
        If regMatch.Success Then
            companyID = regMatch.Groups(2).Value
            cName = DBMS.ExecScalar("SELECT c_name FROM SQL_Company WHERE C_userid='" & companyID & "' and M_Habitus>=6 and c_name is not null")
            ' A name is found only for a company with M_Habitus of at least 6 and a non-null name;
            ' otherwise control falls through to the alert below.
            If AppFun.NotNull(cName) Then
                Response.Write("<title>" & cName & "</title>")
                strPath = AppConst.SiteUrl & "/" & AppConst.MemberPath & "/" & companyID & "/index.html"
                ' A zero-width blank frame beside a full frame shows the member's static index
                ' page.
                Response.Write("<frameset framespacing=0 cols=0,* rows=* border=0 frameborder=NO><frame src=about:blank marginwidth=0 marginheight=0 noresize><frame src='" & strPath & "'></frameset>")
                Response.End()
                Exit Sub
            End If
        End If
        ' Reached when the URL does not match or no company qualifies; the script alerts, then
        ' opens the site home in the parent window.
        Response.Write("<script>alert('页面打开出错，下面是产生错误的可能原因：\n\n·您输入的网址有误或该企业已过期！\n\n·点击确定进入“" & AppConst.SiteName & "”首页！！');window.open('" & AppConst.SiteUrl & "','_parent');</script>")
        Response.End()
    End Sub
    Protected Sub Page_Loaded()
        DBMS.Close()
    End Sub
End Class
