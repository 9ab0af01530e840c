<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Expo" %>
<html>
<head><title>展会信息</title></head>
<body>
<p><a href="index.html">首页</a></p>
<table border="1">
<tr><th>展会</th><th>地点</th><th>开始</th><th>结束</th></tr>
<% Do While Not rsj.EOF %>
<tr><td><a href="Expo_Detail.aspx?id=<%= rsj("id").Value %>"><%= Server.HtmlEncode("" & rsj("Title").Value) %></a></td>
<td><%= Server.HtmlEncode("" & rsj("address").Value) %></td><td><%= rsj("Begintime").Value %></td><td><%= rsj("endtime").Value %></td></tr>
<% rsj.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
