<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_news" %>
<html>
<head><title>最新资讯</title></head>
<body>
<p>最近一天新增资讯 <%= NewsCount() %> 条。<a href="<%= AppConst.SiteUrl %>/Article/index.aspx" target="_blank">查看资讯</a></p>
</body>
</html>
<% Page_Loaded() %>
