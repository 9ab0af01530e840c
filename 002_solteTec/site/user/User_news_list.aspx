<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_news_list" %>
<html>
<head><title>公司新闻</title></head>
<body>
<p><a href="User_news_add.aspx">发布新闻</a></p>
<form method="get" action="User_news_list.aspx">关键字 <input type="text" name="K" /> <input type="hidden" name="C" value="0" /> <input type="submit" value="搜索" /></form>
<table border="1">
<tr><th>标题</th><th>类别</th><th>点击</th><th>状态</th><th>时间</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Server.HtmlEncode("" & Rs("Title").Value) %></td><td><%= Rs("ClassName").Value %></td><td><%= Rs("hits").Value %></td>
<td><% If "" & Rs("Passed").Value = "1" Then %>已审核<% Else %>未审核<% End If %></td><td><%= Rs("inputtime").Value %></td>
<td><a href="User_news_edit.aspx?id=<%= Rs("id").Value %>">修改</a> <a href="User_news_list.aspx?send=Del&amp;Id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_news_list.aspx?page=<%= p %>&amp;C=0"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
