<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_favorite_website" %>
<html>
<head><title>网址收藏</title></head>
<body>
<p><a href="user_favorite_info.aspx?f_type=1">商机</a> <a href="user_favorite_info.aspx?f_type=2">产品</a> <a href="user_favorite_info.aspx?f_type=3">商城产品</a> <a href="User_favorite_website.aspx">网址</a></p>
<table border="1">
<tr><th>网站名称</th><th>网址</th><th>说明</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("w_name").Value) %></td><td><a href="<%= Server.HtmlEncode("" & Rs("w_url").Value) %>" target="_blank"><%= Server.HtmlEncode("" & Rs("w_url").Value) %></a></td><td><%= Server.HtmlEncode("" & Rs("w_sm").Value) %></td>
<td><a href="user_favorite_editwebsite.aspx?id=<%= Rs("Id").Value %>">修改</a> <a href="User_favorite_website.aspx?send=Del&amp;Id=<%= Rs("Id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_favorite_website.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
<form name="website" method="post" action="User_favorite_website.aspx">
<input type="hidden" name="addnotepad" value="ok" />
<input type="hidden" name="w_userid" value="<%= Server.HtmlEncode("" & AppConst.CookieUserID) %>" />
<table>
<tr><td>网站名称</td><td><input type="text" name="w_name" /></td></tr>
<tr><td>网址</td><td><input type="text" name="w_url" value="http://" /></td></tr>
<tr><td>说明</td><td><input type="text" name="w_sm" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
