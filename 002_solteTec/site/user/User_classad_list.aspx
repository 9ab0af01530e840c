<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_classad_list" %>
<html>
<head><title>分类信息</title></head>
<body>
<p><a href="User_classad_add.aspx">发布分类信息</a></p>
<table border="1">
<tr><th>标题</th><th>类别</th><th>审核</th><th>发布时间</th><th>到期</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("title").Value) %></td><td><%= Server.HtmlEncode("" & Rs("type").Value) %></td><td><% If "" & Rs("mark").Value = "1" Then %>已审核<% Else %>未审核<% End If %></td><td><%= Rs("date").Value %></td><td><%= Rs("stop").Value %></td>
<td><a href="user_classad_edit.aspx?id=<%= Rs("adid").Value %>">修改</a> <a href="User_classad_list.aspx?send=Del&amp;Id=<%= Rs("adid").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_classad_list.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
