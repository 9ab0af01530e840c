<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_website_link" %>
<html>
<head><title>友情链接</title></head>
<body>
<p><a href="User_website_addlink.aspx">添加友情链接</a> <a href="user_website_config.aspx">网站设置</a></p>
<table border="1">
<tr><th>网站名称</th><th>网址</th><th>类型</th><th>Logo</th><th>显示</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("L_title").Value) %></td><td><%= Server.HtmlEncode("" & Rs("L_comment").Value) %></td><td><% If "" & Rs("L_type").Value = "1" Then %>图片<% Else %>文字<% End If %></td><td><%= Server.HtmlEncode("" & Rs("L_logo").Value) %></td>
<td><% If "" & Rs("L_unit").Value = "1" Then %>是<% Else %>否<% End If %></td>
<td><a href="user_website_editlink.aspx?id=<%= Rs("id").Value %>">修改</a> <a href="user_website_link.aspx?action=del&amp;id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
