<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.shopping_list" %>
<html>
<head><title><%= BigClassName %> - 订购中心</title>
<script type="text/javascript">function check() { return true; }</script>
</head>
<body>
<h3><%= BigClassName %></h3>
<%= SearchForm() %>
<%= GetSmallList(4) %>
<%= ViewLink() %>
<%= RecordList() %>
<%= Pagination() %>
<p>共 <%= RecordCount %> 个商品</p>
<h4>热点产品</h4>
<%= GetChannelHotProducts(10) %>
</body>
</html>
<% Page_Loaded() %>
