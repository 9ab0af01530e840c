<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_News_Detail" %>
<html>
<head><title>公司动态</title></head>
<body>
<p><a href="index.html">首页</a></p>
<% If rsp.EOF Then %>
<p>该动态不存在。</p>
<% Else %>
<h2><%= Server.HtmlEncode("" & rsp("Title").Value) %></h2>
<p>作者：<%= Server.HtmlEncode("" & rsp("Author").Value) %> 来源：<%= Server.HtmlEncode("" & rsp("Source").Value) %> 时间：<%= rsp("inputtime").Value %></p>
<div><%= rsp("Content").Value %></div>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
