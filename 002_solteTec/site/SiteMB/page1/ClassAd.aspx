<%@ Page Language="VB" Inherits="solteTec.Sitemb_ClassAd" %>
<html>
<head><title>分类信息</title></head>
<body>
<p><a href="index.html">首页</a></p>
<%= GetProductHtml() %>
<p>页：<% For p As Integer = 1 To rsp.PageCount %><a href="ClassAd.aspx?userid=<%= Server.UrlEncode(Request.QueryString("userid")) %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
