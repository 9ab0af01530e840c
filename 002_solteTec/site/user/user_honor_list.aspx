<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_honor_list" %>
<html>
<head><title>荣誉证书</title></head>
<body>
<p><a href="user_honor_add.aspx">添加证书</a></p>
<table border="1">
<tr><th>证书名称</th><th>发证机构</th><th>生效日期</th><th>截止日期</th><th>图片</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("h_name").Value) %></td><td><%= Server.HtmlEncode("" & Rs("h_setup").Value) %></td><td><%= Rs("h_starttime").Value %></td><td><%= Rs("h_endtime").Value %></td><td><%= Server.HtmlEncode("" & Rs("h_Pic").Value) %></td>
<td><a href="user_honor_edit.aspx?id=<%= Rs("id").Value %>">修改</a> <a href="user_honor_list.aspx?action=del&amp;id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="user_honor_list.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
