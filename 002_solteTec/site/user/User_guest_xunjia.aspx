<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_guest_xunjia" %>
<html>
<head><title>收到的询价</title></head>
<body>
<p><a href="User_guest_xunjia.aspx?type=1">商机询价</a> | <a href="User_guest_xunjia.aspx?type=2">产品询价</a>　共 <%= cplytj() %> 条</p>
<form name="xunjia" method="post" action="User_guest_action.aspx?send=3">
<table border="1">
<tr><th></th><th>标题</th><th>询价人</th><th>E-mail</th><th>电话</th><th>地址</th><th>内容</th><th>时间</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td><td><%= Rs("title").Value %></td><td><%= Rs("Formname").Value %> <%= Rs("M_userid").Value %></td><td><%= Rs("Formemail").Value %></td>
<td><%= Rs("Tel").Value %></td><td><%= Rs("Address").Value %></td><td><%= Rs("content").Value %></td><td><%= Rs("s_date").Value %></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<input type="submit" value="删除选中的询价" />
</form>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_guest_xunjia.aspx?type=<%= Request("type") %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
