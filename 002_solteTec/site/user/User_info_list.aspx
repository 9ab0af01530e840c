<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_info_list" %>
<html>
<head><title>管理供求商机</title></head>
<body>
<p>您可以发布 <%= CanReleaseInfo() %> 条商机，已发布 <%= Rs.RecordCount %> 条，过期 <%= ElapseInfoCount() %> 条，未审核 <%= NotCheckInfoCount() %> 条。
<a href="user_info_add.aspx">发布商机</a> | <a href="User_Info_action.aspx?S=4">重发全部过期商机</a></p>
<%= errmsg %>
<table border="1">
<tr><th>标题</th><th>发布时间</th><th>截止时间</th><th>状态</th><th>推荐</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><a href="user_info_Edit.aspx?Id=<%= Rs("id").Value %>&amp;page=<%= Request.QueryString("page") %>"><%= GetTitle() %></a></td>
<td><%= Rs("I_fbtime").Value %></td><td><%= Rs("I_JzTime").Value %></td><td><%= GetUnit() %></td>
<td><% If "" & Rs("I_paixu").Value = "5" Then %>已推荐 <a href="User_info_paixu.aspx?action=cancel&amp;id=<%= Rs("id").Value %>">取消</a><% Else %><a href="User_info_paixu.aspx?action=paixu&amp;id=<%= Rs("id").Value %>&amp;scid=<%= Rs("I_SmallClassId").Value %>">推荐</a><% End If %></td>
<td><a href="user_info_Edit.aspx?Id=<%= Rs("id").Value %>">修改</a>
<a href="User_Info_action.aspx?S=2&amp;Id=<%= Rs("id").Value %>&amp;page=<%= Request.QueryString("page") %>">重发</a>
<a href="User_Info_action.aspx?S=3&amp;Id=<%= Rs("id").Value %>&amp;page=<%= Request.QueryString("page") %>">撤下</a>
<a href="User_Info_action.aspx?S=1&amp;Id=<%= Rs("id").Value %>&amp;page=<%= Request.QueryString("page") %>">删除</a>
<a href="User_Info_matching.aspx?ID=<%= Rs("id").Value %>">匹配</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_info_list.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
