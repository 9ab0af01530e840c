<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Products_sort" %>
<html>
<head><title><%= ThreeClassName %> - 产品展厅</title></head>
<body>
<h3><%= ThreeClassName %></h3>
<%= RecordList() %>
<%= Pagination() %>
</body>
</html>
<% Page_Loaded() %>
