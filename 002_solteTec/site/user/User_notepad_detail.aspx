<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_notepad_detail" %>
<html>
<head><title>记事本</title></head>
<body>
<table border="1">
<tr><td>标题</td><td><%= Server.HtmlEncode("" & Rs("title").Value) %></td></tr>
<tr><td>分类</td><td><%= Server.HtmlEncode("" & Rs("class").Value) %></td></tr>
<tr><td>提醒</td><td><%= Rs("remind").Value %> <%= Rs("remindtime").Value %></td></tr>
<tr><td>时间</td><td><%= Rs("datatime").Value %></td></tr>
<tr><td>内容</td><td><%= Server.HtmlEncode("" & Rs("info").Value) %></td></tr>
</table>
<p><a href="User_notepad_list.aspx">返回</a></p>
</body>
</html>
<% Page_Loaded() %>
