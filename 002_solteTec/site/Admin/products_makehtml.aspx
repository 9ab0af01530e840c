<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_products_makehtml" %>
<html>
<head><title>生成产品信息</title></head>
<body>
<p><a href="Admin_MakeHtml.aspx?action=3&channel=products">生成全部产品页</a> | <a href="Admin_MakeHtml.aspx?action=0">生成进度</a></p>
<p><%= AppFun.Pagination(rs) %></p>
<table border="1">
<tr><th>ID</th><th>产品</th><th>企业</th><th>静态页</th><th></th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_name").Value)) %></td>
<td><a href="<%= GetCompanyUrl() %>" target="_blank"><%= Server.HtmlEncode(Convert.ToString(rs("P_userid").Value)) %></a></td>
<td><%= CheckHtml() %></td>
<td><a href="products_makehtml.aspx?id=<%= rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
