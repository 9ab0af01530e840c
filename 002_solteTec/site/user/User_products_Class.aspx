<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_Class" %>
<html>
<head><title>产品系列</title></head>
<body>
<p><a href="User_products_AddClass.aspx">添加产品系列</a></p>
<%= errmsg %>
<table border="1">
<tr><th>系列名称</th><th>说明</th><th>排序</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><a href="User_products_list.aspx?C=<%= Rs("id").Value %>"><%= Rs("MC_Name").Value %></a></td><td><%= Rs("MC_Explain").Value %></td><td><%= Rs("MC_OrderBy").Value %></td>
<td><a href="User_products_EditClass.aspx?Id=<%= Rs("id").Value %>">修改</a>
<a href="User_products_action.aspx?Action=4&amp;Id=<%= Rs("id").Value %>">上移</a>
<a href="User_products_action.aspx?Action=41&amp;Id=<%= Rs("id").Value %>">下移</a>
<a href="User_products_action.aspx?Action=5&amp;Id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_products_Class.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
