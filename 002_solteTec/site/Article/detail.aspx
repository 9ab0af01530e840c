<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Article_detail" %>
<html>
<head><title><%= Server.HtmlEncode("" & Rs("Title").Value) %> - <%= ChannelName %></title></head>
<body>
<p><a href="index.aspx"><%= ChannelName %></a> &gt; <a href="list.aspx?id=<%= Rs("BigClassID").Value %>"><%= Rs("ClassName").Value %></a></p>
<%= ArticleContent() %>
<h4>相关<%= ChannelSortName %></h4>
<%= GetRelevance() %>
</body>
</html>
<% Page_Loaded() %>
