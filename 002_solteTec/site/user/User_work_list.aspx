<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_work_list" %>
<html>
<head><title>招聘信息</title></head>
<body>
<p><a href="User_work_add.aspx">发布招聘</a> <a href="User_work_person.aspx">收到的应聘</a> <a href="User_work_search.aspx">搜索人才</a> <a href="User_work_favorite.aspx">人才库</a></p>
<table border="1">
<tr><th>职位</th><th>人数</th><th>地点</th><th>点击</th><th>时间</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("job").Value) %></td><td><%= Rs("zpnum").Value %></td><td><%= Server.HtmlEncode("" & Rs("gzdd").Value) %></td><td><%= Rs("click").Value %></td><td><%= Rs("idate").Value %></td>
<td><a href="User_work_edit.aspx?id=<%= Rs("id").Value %>">修改</a> <a href="User_work_list.aspx?send=Del&amp;Id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_work_list.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
