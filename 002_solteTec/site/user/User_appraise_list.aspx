<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_appraise_list" %>
<html>
<head><title>收到的评价</title></head>
<body>
<p>好评 <%= Appraise.Good %>，中评 <%= Appraise.General %>，差评 <%= Appraise.Bad %>，好评率 <%= Appraise.GoodRate %></p>
<table border="1">
<tr><th>评价</th><th>评价人</th><th>内容</th><th>时间</th><th></th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><%= Choose(Math.Max(1, Math.Min(3, CInt(AppFun.IsNull(Rs("A_appraise").Value, 1)))), "好评", "中评", "差评") %></td><td><%= Rs("A_man").Value %></td><td><%= Rs("A_content").Value %></td><td><%= Rs("A_time").Value %></td>
<td><a href="User_appraise_list.aspx?send=Del&amp;Id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_appraise_list.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
