<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_index" %>
<html>
<head><title>广告服务</title></head>
<body>
<h3>广告服务</h3>
<table border="1">
<tr><th>类型</th><th>广告位</th><th>积分</th><th>说明</th><th>订购</th></tr>
<% Do While Not Rs.EOF %>
<tr><% WriteClassName() %>
<td><%= Server.HtmlEncode("" & Rs("S_sortname").Value) %></td>
<td><%= Rs("S_jifeng").Value %></td>
<td><a href="adserver_detail.aspx?id=<%= Rs("id").Value %>">详细说明</a></td>
<td><a href="ad_order.aspx?id=<%= Rs("id").Value %>">订购</a></td></tr>
<% Rs.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
