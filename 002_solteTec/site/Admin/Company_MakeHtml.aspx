<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Company_MakeHtml" %>
<html>
<head><title>生成企业信息</title></head>
<body>
<p><a href="Admin_MakeHtml.aspx?action=3&channel=company">生成全部企业页</a> | <a href="Admin_MakeHtml.aspx?action=0">生成进度</a></p>
<p><a href="Company_MakeHtml.aspx?tj=0">全部企业</a> | <a href="Company_MakeHtml.aspx?tj=1">首页推荐</a> | <a href="Company_MakeHtml.aspx?tj=7">热门推荐</a>　<%= tjtype %></p>
<p><%= AppFun.Pagination(rs) %></p>
<form method="post" action="Admin_MakeHtml.aspx?action=4&channel=company">
<table border="1">
<tr><th></th><th>ID</th><th>企业</th><th>会员</th><th>静态页</th><th></th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><input type="checkbox" name="id" value="<%= rs("id").Value %>" /></td>
<td><%= rs("id").Value %></td>
<td><a href="<%= GetCompanyUrl() %>" target="_blank"><%= Server.HtmlEncode(Convert.ToString(rs("C_Name").Value)) %></a></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("C_Userid").Value)) %></td>
<td><%= CheckHtml() %></td>
<td><a href="Company_MakeHtml.aspx?id=<%= rs("id").Value %>" onclick="return confirm('删除该企业及其会员资料？');">删除</a></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
<input type="submit" value="生成选中的企业" />
</form>
</body>
</html>
<% Page_Loaded() %>
