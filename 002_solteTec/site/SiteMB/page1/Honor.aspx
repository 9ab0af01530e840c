<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Honor" %>
<html>
<head><title>荣誉证书</title></head>
<body>
<p><a href="index.html">首页</a></p>
<table border="1">
<tr><th>证书</th><th>发证机构</th><th>有效期</th><th>图片</th></tr>
<% Do While Not rsj.EOF %>
<tr><td><%= Server.HtmlEncode("" & rsj("h_name").Value) %></td><td><%= Server.HtmlEncode("" & rsj("h_setup").Value) %></td>
<td><%= rsj("h_starttime").Value %> - <%= rsj("h_endtime").Value %></td>
<td><% If Not AppFun.IsNull(rsj("h_Pic").Value) Then %><img src="<%= AppConst.SiteUrl %>/upload/info/<%= rsj("h_Pic").Value %>" /><% End If %></td></tr>
<% rsj.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
