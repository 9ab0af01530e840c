<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Expo_Detail" %>
<html>
<head><title>展会信息</title></head>
<body>
<p><a href="index.html">首页</a></p>
<% If rsp.EOF Then %>
<p>该展会不存在。</p>
<% Else %>
<h2><%= Server.HtmlEncode("" & rsp("Title").Value) %></h2>
<table border="1">
<tr><td>地点</td><td><%= Server.HtmlEncode("" & rsp("address").Value) %></td></tr>
<tr><td>时间</td><td><%= rsp("Begintime").Value %> - <%= rsp("endtime").Value %></td></tr>
<tr><td>主办</td><td><%= Server.HtmlEncode("" & rsp("front").Value) %></td></tr>
<tr><td>承办</td><td><%= Server.HtmlEncode("" & rsp("undertake").Value) %></td></tr>
<tr><td>联系人</td><td><%= Server.HtmlEncode("" & rsp("linkman").Value) %> <%= Server.HtmlEncode("" & rsp("linktel").Value) %> <%= Server.HtmlEncode("" & rsp("linkmail").Value) %></td></tr>
</table>
<div><%= rsp("Content").Value %></div>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
