<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Article_search" %>
<html>
<head><title><%= Server.HtmlEncode("" & keyword) %> - <%= ChannelName %></title></head>
<body>
<form method="get" action="search.aspx">
<input type="text" name="keyword" value="<%= Server.HtmlEncode("" & keyword) %>" />
<select name="news"><option value="0">标题</option><option value="1">内容</option></select>
<input type="submit" value="搜索" />
</form>
<p>共 <%= rs.RecordCount %> 条</p>
<table>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><a href="<%= AppFun.GetDetailUrl(rs("id").Value, Nothing, Nothing, True) %>"><%= Server.HtmlEncode("" & rs("Title").Value) %></a><br />
<%= AppFun.FixedLenText(DisableHtml("" & rs("Content").Value), 100) %></td><td><%= rs("inputtime").Value %></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<%= AppFun.Pagination(rs) %>
</body>
</html>
<% Page_Loaded() %>
