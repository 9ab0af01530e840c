<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_searchs" %>
<html>
<head><title>搜索<%= SearchTypeName %></title></head>
<body>
<p><a href="index.aspx">人才频道</a></p>
<h3><%= SearchTypeName %></h3>
<table border="1">
<% Dim i As Integer = 0
If stype = "company" Then %>
<tr><th>公司</th><th>职位</th><th>工作地点</th><th>发布日期</th></tr>
<% Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & rs("c_name").Value) %></td><td><a href="job.aspx?uid=<%= Server.UrlEncode("" & rs("uname").Value) %>&amp;id=<%= rs("id").Value %>"><%= Server.HtmlEncode("" & rs("job").Value) %></a></td><td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td><td><%= rs("idate").Value %></td></tr>
<% i += 1 : rs.MoveNext() : Loop
Else %>
<tr><th>姓名</th><th>应聘岗位</th><th>工作地点</th><th>登记日期</th></tr>
<% Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><a href="person.aspx?id=<%= rs("id").Value %>"><%= Server.HtmlEncode("" & rs("iname").Value) %></a></td><td><%= Server.HtmlEncode("" & rs("job").Value) %></td><td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td><td><%= rs("idate").Value %></td></tr>
<% i += 1 : rs.MoveNext() : Loop
End If %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="search.aspx?stype=<%= Server.UrlEncode("" & stype) %>&amp;key=<%= Server.UrlEncode("" & Request("key")) %>&amp;gzdd=<%= Server.UrlEncode("" & Request("gzdd")) %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
