<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_viewmail" %>
<html>
<head><title><%= Server.HtmlEncode("" & rs("title").Value) %></title></head>
<body>
<p><a href="mailbox.aspx">站内信箱</a></p>
<table border="1">
<tr><td>标题</td><td><%= Server.HtmlEncode("" & rs("title").Value) %></td></tr>
<tr><td>发信人</td><td><%= Server.HtmlEncode("" & rs("sendname").Value) %></td></tr>
<tr><td>时间</td><td><%= rs("sdate").Value %></td></tr>
<tr><td>内容</td><td><%= rs("mailtext").Value %></td></tr>
</table>
<p><a href="viewmail.aspx?del=<%= rs("id").Value %>">删除</a></p>
</body>
</html>
<% Page_Loaded() %>
