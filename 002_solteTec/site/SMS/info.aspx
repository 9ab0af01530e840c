<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_info" %>
<html>
<head><title>最新商机</title></head>
<body>
<p>今日新增商机 <%= iCount() %> 条。</p>
<table border="1">
<tr><th>标题</th><th>公司</th><th>地区</th><th>时间</th></tr>
<% Do While Not rslist.EOF %>
<tr><td><a href="<%= AppFun.GetDetailUrl(rslist("ID").Value, "info") %>" target="_blank"><%= Server.HtmlEncode("" & rslist("I_title").Value) %></a></td><td><%= Server.HtmlEncode("" & rslist("C_name").Value) %></td>
<td><%= Server.HtmlEncode("" & rslist("M_province").Value) %> <%= Server.HtmlEncode("" & rslist("M_city").Value) %></td><td><%= rslist("I_fbtime").Value %></td></tr>
<% rslist.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
