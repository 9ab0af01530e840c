<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_work_mail" %>
<html>
<head><title>应聘信件</title></head>
<body>
<% If Not rse.EOF Then %>
<table border="1">
<tr><td>标题</td><td><%= Server.HtmlEncode("" & rse("title").Value) %></td></tr>
<tr><td>应聘人</td><td><%= Server.HtmlEncode("" & rse("sendname").Value) %>（<%= Server.HtmlEncode("" & rse("senduid").Value) %>）</td></tr>
<tr><td>时间</td><td><%= rse("sdate").Value %></td></tr>
<tr><td>内容</td><td><%= rse("mailtext").Value %></td></tr>
</table>
<% Else %>
<p>找不到该信件。</p>
<% End If %>
<p><a href="User_work_person.aspx">返回</a></p>
</body>
</html>
<% Page_Loaded() %>
