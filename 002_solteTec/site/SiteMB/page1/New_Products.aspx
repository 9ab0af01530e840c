<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_New_Products" %>
<html>
<head><title>加密产品</title></head>
<body>
<p><a href="index.html">首页</a></p>
<%= GetProductHtml() %>
<p>页：<% For p As Integer = 1 To rsp.PageCount %><a href="New_Products.aspx?userid=<%= Server.UrlEncode(Request.QueryString("userid")) %>&amp;P_MyClassID=<%= Server.UrlEncode("" & Request("P_MyClassID")) %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
