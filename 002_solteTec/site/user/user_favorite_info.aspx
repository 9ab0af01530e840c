<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_favorite_info" %>
<html>
<head><title>收藏夹</title></head>
<body>
<p><a href="user_favorite_info.aspx?f_type=1">商机</a> <a href="user_favorite_info.aspx?f_type=2">产品</a> <a href="user_favorite_info.aspx?f_type=3">商城产品</a> <a href="User_favorite_website.aspx">网址</a></p>
<h3>收藏的<%= typeName %></h3>
<table border="1">
<tr><th>名称</th><th>会员</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><a href="../<%= typeChannel %>/detail.aspx?id=<%= Rs("id").Value %>" target="_blank"><%= Server.HtmlEncode("" & Rs("P_name").Value) %></a></td><td><%= Rs("P_Userid").Value %></td>
<td><a href="user_favorite_info.aspx?f_type=<%= f_type %>&amp;send=Del&amp;Id=<%= Rs.Fields(1).Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="user_favorite_info.aspx?f_type=<%= f_type %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
