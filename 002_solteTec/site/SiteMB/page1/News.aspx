<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_News" %>
<html>
<head><title>公司动态</title></head>
<body>
<p><a href="index.html">首页</a></p>
<table border="1">
<tr><th>标题</th><th>时间</th></tr>
<% Do While Not rsj.EOF %>
<tr><td><a href="News_Detail.aspx?id=<%= rsj("id").Value %>"><%= Server.HtmlEncode("" & rsj("Title").Value) %></a></td><td><%= rsj("inputtime").Value %></td></tr>
<% rsj.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
