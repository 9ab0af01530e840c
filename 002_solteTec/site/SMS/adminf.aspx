<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_adminf" %>
<html>
<head><title>管理好友</title></head>
<body>
<p><a href="adminf.aspx?ftype=1">我的好友</a> | <a href="adminf.aspx?ftype=2">陌生人</a> | <a href="adminf.aspx?ftype=3">黑名单</a></p>
<table border="1">
<tr><th>商友</th><th>姓名</th><th>公司</th><th>地区</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & rs("F_Userid").Value) %></td><td><%= Server.HtmlEncode("" & rs("M_name").Value) %></td><td><%= Server.HtmlEncode("" & rs("C_name").Value) %></td>
<td><%= Server.HtmlEncode("" & rs("M_Province").Value) %> <%= Server.HtmlEncode("" & rs("M_city").Value) %></td>
<td><a href="adminf.aspx?id=<%= Server.UrlEncode("" & rs("F_Userid").Value) %>&amp;cmd=del&amp;ftype=<%= ftype %>">删除</a>
移到：<a href="adminf.aspx?id=<%= Server.UrlEncode("" & rs("F_Userid").Value) %>&amp;cmd=add&amp;ftype=1">我的好友</a>
<a href="adminf.aspx?id=<%= Server.UrlEncode("" & rs("F_Userid").Value) %>&amp;cmd=add&amp;ftype=2">陌生人</a>
<a href="adminf.aspx?id=<%= Server.UrlEncode("" & rs("F_Userid").Value) %>&amp;cmd=add&amp;ftype=3">黑名单</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="adminf.aspx?ftype=<%= ftype %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
<p><%= msg %></p>
</body>
</html>
<% Page_Loaded() %>
