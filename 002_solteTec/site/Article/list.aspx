<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Article_list" %>
<html>
<head><title><%= BigClassName %> - <%= ChannelName %></title></head>
<body>
<p><a href="index.aspx"><%= ChannelName %></a> &gt; <%= BigClassName %> <%= SmallClassName %></p>
<%= SortList() %>
<%= RecordList() %>
<%= Pagination() %>
<p>共 <%= RecordCount %> 条</p>
</body>
</html>
<% Page_Loaded() %>
