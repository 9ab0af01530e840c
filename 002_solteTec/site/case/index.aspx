<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.case_index" %>
<html>
<head><title>成功案例</title></head>
<body>
<h3>成功案例</h3>
<table border="1">
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><% If AppFun.NotNull(rs("upphoto").Value) Then %><img src="<%= rs("upphoto").Value %>" width="120" alt="" /><% End If %></td>
<td><a href="<%= rs("siteurl").Value %>" target="_blank"><%= Server.HtmlEncode("" & rs("title").Value) %></a><br /><%= rs("Comment").Value %></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<%= AppFun.Pagination(rs) %>
</body>
</html>
<% Page_Loaded() %>
