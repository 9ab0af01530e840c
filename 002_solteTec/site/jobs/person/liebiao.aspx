<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_liebiao" %>
<html>
<head><title>职位搜索</title></head>
<body>
<p><a href="main.aspx">个人求职中心</a></p>
<table border="1">
<tr><th>公司</th><th>职位</th><th>工作地点</th><th>发布日期</th><th></th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & rs("c_name").Value) %></td><td><a href="../job.aspx?uid=<%= Server.UrlEncode("" & rs("uname").Value) %>&amp;id=<%= rs("id").Value %>"><%= Server.HtmlEncode("" & rs("job").Value) %></a></td>
<td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td><td><%= rs("idate").Value %></td><td><a href="addfavorite.aspx?id=<%= rs("id").Value %>">加入职位库</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="liebiao.aspx?key=<%= Server.UrlEncode("" & Request("key")) %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
