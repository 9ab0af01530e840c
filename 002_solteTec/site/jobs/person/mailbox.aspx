<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_mailbox" %>
<html>
<head><title>站内信箱</title></head>
<body>
<p><a href="main.aspx">个人求职中心</a> 新信件 <%= mailnum %> 封</p>
<table border="1">
<tr><th>标题</th><th>发信人</th><th>时间</th><th>状态</th><th></th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><a href="viewmail.aspx?id=<%= rs("id").Value %>"><%= Server.HtmlEncode("" & rs("title").Value) %></a></td><td><%= Server.HtmlEncode("" & rs("sendname").Value) %></td><td><%= rs("sdate").Value %></td>
<td><% If CInt(AppFun.IsNull(rs("newmail").Value, 0)) = 0 Then %>未读<% Else %>已读<% End If %></td><td><a href="mailbox.aspx?del=<%= rs("id").Value %>">删除</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="mailbox.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
