<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_work_search" %>
<html>
<head><title>搜索人才</title></head>
<body>
<form method="get" action="User_work_search.aspx">姓名 <input type="text" name="key" value="<%= Server.HtmlEncode("" & Request("key")) %>" /> <input type="submit" value="搜索" /></form>
<table border="1">
<tr><th>姓名</th><th>性别</th><th>学历</th><th>专业</th><th>求职意向</th><th>时间</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><a href="user_person_view.aspx?id=<%= Rs("id").Value %>"><%= Server.HtmlEncode("" & Rs("iname").Value) %></a></td><td><%= Rs("sex").Value %></td><td><%= Rs("edu").Value %></td><td><%= Server.HtmlEncode("" & Rs("zye").Value) %></td><td><%= Server.HtmlEncode("" & Rs("job").Value) %></td><td><%= Rs("idate").Value %></td>
<td><a href="user_person_AddFav.aspx?id=<%= Rs("id").Value %>">加入人才库</a> <a href="user_person_view.aspx?id=<%= Rs("id").Value %>">发面试通知</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_work_search.aspx?page=<%= p %>&amp;key=<%= Server.UrlEncode("" & Request("key")) %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
