<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_guest_company" %>
<html>
<head><title>收到的留言</title></head>
<body>
<p>未读留言 <%= guestCount %> 条。<a href="User_guest_Send.aspx">发送留言</a></p>
<form name="msgs" method="post" action="User_guest_action.aspx?send=2">
<table border="1">
<tr><th></th><th>标题</th><th>发送人</th><th>附件</th><th>时间</th><th>状态</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><input type="checkbox" name="id" value="<%= Rs("Id").Value %>" /></td><td><a href="User_guest_detail.aspx?id=<%= Rs("Id").Value %>"><%= Rs("M_Title").Value %></a></td>
<td><%= Rs("M_SendUserid").Value %> <%= Rs("M_Name").Value %></td><td><% If Not AppFun.IsNull(Rs("M_Encls").Value) Then %>有附件<% End If %></td><td><%= Rs("M_Time").Value %></td>
<td><% If "" & Rs("M_Read").Value = "1" Then %>已读<% Else %>未读<% End If %></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<input type="submit" value="删除选中的留言" />
</form>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_guest_company.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
