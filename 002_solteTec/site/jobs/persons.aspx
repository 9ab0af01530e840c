<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_persons" %>
<html>
<head><title>求职简历</title></head>
<body>
<p><a href="index.aspx">人才频道</a></p>
<table border="1">
<tr><th>姓名</th><th>性别</th><th>学历</th><th>应聘岗位</th><th>工作地点</th><th>登记日期</th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><a href="person.aspx?id=<%= rs("id").Value %>"><%= Server.HtmlEncode("" & rs("iname").Value) %></a></td><td><%= Server.HtmlEncode("" & rs("sex").Value) %></td><td><%= Server.HtmlEncode("" & rs("edu").Value) %></td>
<td><%= Server.HtmlEncode("" & rs("job").Value) %></td><td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td><td><%= rs("idate").Value %></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="persons.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
