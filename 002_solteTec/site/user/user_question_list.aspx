<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_question_list" %>
<html>
<head><title>我的提问</title></head>
<body>
<p><a href="user_question_add.aspx">我要提问</a> <a href="user_question_all.aspx">全部问答</a></p>
<table border="1">
<tr><th>标题</th><th>时间</th><th>审核</th><th>回复</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("title").Value) %></td><td><%= Rs("f_datetime").Value %></td><td><% If "" & Rs("pass").Value = "1" Then %>已审核<% Else %>未审核<% End If %></td><td><%= Server.HtmlEncode("" & Rs("recontent").Value) %></td>
<td><a href="user_question_edit.aspx?id=<%= Rs("id").Value %>">修改</a> <a href="user_question_list.aspx?action=del&amp;Id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="user_question_list.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
