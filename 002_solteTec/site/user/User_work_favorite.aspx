<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_work_favorite" %>
<html>
<head><title>人才库</title></head>
<body>
<table border="1">
<tr><th>姓名</th><th>性别</th><th>学历</th><th>专业</th><th>求职意向</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><a href="user_person_view.aspx?id=<%= Rs("fuid").Value %>"><%= Server.HtmlEncode("" & Rs("iname").Value) %></a></td><td><%= Rs("sex").Value %></td><td><%= Rs("edu").Value %></td><td><%= Server.HtmlEncode("" & Rs("zye").Value) %></td><td><%= Server.HtmlEncode("" & Rs("job").Value) %></td>
<td><a href="user_person_view.aspx?id=<%= Rs("fuid").Value %>">发面试通知</a> <a href="User_work_favorite.aspx?action=del&amp;id=<%= Rs("fuid").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_work_favorite.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
