<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Products_search" %>
<html>
<head><title><%= Server.HtmlEncode("" & Keyword) %> - 商品搜索</title>
<script type="text/javascript">function check() { return true; }</script>
</head>
<body>
<%= SearchForm() %>
<p>找到 <%= RecordCount %> 个商品</p>
<%= RecordList() %>
<%= Pagination() %>
<h4>推荐企业</h4>
<%= GetTopCompany(10, Keyword) %>
</body>
</html>
<% Page_Loaded() %>
