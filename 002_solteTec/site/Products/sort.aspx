<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Products_sort" %>
<html>
<head><title><%= SmallClassName %> - 产品展厅</title>
<script type="text/javascript">function check() { return true; }</script>
</head>
<body>
<h3><%= SmallClassName %></h3>
<%= SearchForm() %>
<%= ViewLink() %>
<%= RecordList() %>
<%= Pagination() %>
<p>共 <%= RecordCount %> 个产品</p>
<h4>热点产品</h4>
<%= GetChannelHotProducts(10) %>
<h4>推荐企业</h4>
<%= GetTopCompany(10) %>
</body>
</html>
<% Page_Loaded() %>
