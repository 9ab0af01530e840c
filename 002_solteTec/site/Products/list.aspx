<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Producsts_list" %>
<html>
<head><title><%= BigClassName %> - 产品展厅</title>
<script type="text/javascript">function check() { return true; }</script>
</head>
<body>
<h3><%= BigClassName %></h3>
<%= SearchForm() %>
<%= GetSmallList(4) %>
<%= ViewLink() %>
<%= RecordList() %>
<%= Pagination() %>
<p>共 <%= RecordCount %> 个产品</p>
<h4>热点产品</h4>
<%= GetChannelHotProducts(10) %>
<h4>推荐企业</h4>
<%= GetChannelTuijianCompany(10) %>
</body>
</html>
<% Page_Loaded() %>
