<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_Friend_chatmsg" %>
<html>
<head><title>消息记录</title></head>
<body>
<table border="1">
<tr><th>发送人</th><th>接收人</th><th>内容</th><th>时间</th><th>已读</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("sendnmb").Value) %></td><td><%= Server.HtmlEncode("" & Rs("recvnmb").Value) %></td><td><%= Server.HtmlEncode("" & Rs("message").Value) %></td><td><%= Rs("wdate").Value %></td>
<td><% If "" & Rs("ifread").Value = "1" Then %>否<% Else %>是<% End If %></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_Friend_chatmsg.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
