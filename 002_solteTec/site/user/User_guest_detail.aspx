<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_guest_detail" %>
<html>
<head><title>阅读留言</title></head>
<body>
<p>未读留言 <%= guestCount %> 条。<a href="User_guest_company.aspx">返回收件箱</a></p>
<table border="1">
<tr><td>标题</td><td><%= Rs("M_Title").Value %></td></tr>
<tr><td>发送人</td><td><%= Rs("M_SendUserid").Value %> <%= Rs("M_Name").Value %></td></tr>
<tr><td>时间</td><td><%= Rs("M_Time").Value %></td></tr>
<tr><td>内容</td><td><%= Rs("M_info").Value %></td></tr>
<tr><td>附件</td><td><% WriteEnclsLink() %></td></tr>
</table>
<p><a href="User_guest_Send.aspx?to=<%= Server.UrlEncode("" & Rs("M_SendUserid").Value) %>">回复</a></p>
</body>
</html>
<% Page_Loaded() %>
