<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_question_all" %>
<html>
<head><title>问答</title></head>
<body>
<p><a href="user_question_add.aspx">我要提问</a> <a href="user_question_list.aspx">我的提问</a></p>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<table border="1">
<tr><td>问：<%= Server.HtmlEncode("" & Rs("title").Value) %>（<%= Server.HtmlEncode("" & Rs("name").Value) %>，<%= Rs("f_datetime").Value %>）</td></tr>
<tr><td><%= Server.HtmlEncode("" & Rs("comment").Value) %></td></tr>
<tr><td>答：<%= Rs("recontent").Value %></td></tr>
</table>
<% i += 1 : Rs.MoveNext() : Loop %>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="user_question_all.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
