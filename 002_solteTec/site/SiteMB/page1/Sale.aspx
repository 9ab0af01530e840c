<%@ Page Language="VB" Inherits="solteTec.Sitemb_Sale" %>
<html>
<head><title>最新供应</title></head>
<body>
<p><a href="index.html">首页</a></p>
<%= GetProductHtml() %>
<p>页：<% For p As Integer = 1 To rsp.PageCount %><a href="Sale.aspx?userid=<%= Server.UrlEncode(Request.QueryString("userid")) %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
