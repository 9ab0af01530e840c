<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_fresiult" %>
<html>
<head><title>查找结果</title></head>
<body>
<p><a href="find.aspx">重新查找</a></p>
<table border="1">
<tr><th>登录名</th><th>姓名</th><th>公司</th><th>地区</th><th>状态</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><a href="userinfo.aspx?id=<%= Server.UrlEncode("" & rs("M_userid").Value) %>"><%= Server.HtmlEncode("" & rs("M_userid").Value) %></a></td><td><%= Server.HtmlEncode("" & rs("M_name").Value) %></td><td><%= Server.HtmlEncode("" & rs("C_name").Value) %></td>
<td><%= Server.HtmlEncode("" & rs("M_Province").Value) %> <%= Server.HtmlEncode("" & rs("M_City").Value) %></td><td><% If AppFun.IsTrue(rs("M_online").Value) Then %>在线<% Else %>离线<% End If %></td>
<td><a href="addfriend.aspx?id=<%= Server.UrlEncode("" & rs("M_userid").Value) %>">加为好友</a> <a href="send.aspx?id=<%= Server.UrlEncode("" & rs("M_userid").Value) %>">洽谈</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="fresiult.aspx?<%= url %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
