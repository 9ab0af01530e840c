<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_work_person" %>
<html>
<head><title>收到的应聘</title></head>
<body>
<table border="1">
<tr><th>标题</th><th>应聘人</th><th>时间</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rsm.EOF And i < Rsm.PageSize %>
<tr><td><a href="User_work_mail.aspx?id=<%= Rsm("id").Value %>"><%= Server.HtmlEncode("" & Rsm("title").Value) %></a></td>
<td><% If "" & Rsm("pid").Value <> "" Then %><a href="user_person_view.aspx?id=<%= Rsm("pid").Value %>"><%= Server.HtmlEncode("" & Rsm("sendname").Value) %></a><% Else %><%= Server.HtmlEncode("" & Rsm("sendname").Value) %><% End If %></td>
<td><%= Rsm("sdate").Value %></td><td><a href="User_work_person.aspx?send=Del&amp;Id=<%= Rsm("id").Value %>">删除</a></td></tr>
<% i += 1 : Rsm.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rsm.PageCount %><a href="User_work_person.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
