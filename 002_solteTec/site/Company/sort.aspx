<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.company_sort" %>
<html>
<head><title><%= SmallClassName %> - 企业大全</title></head>
<body>
<h3><%= SmallClassName %></h3>
<%= SearchForm() %>
<%= ViewLink() %>
<%= RecordList() %>
<%= Pagination() %>
<p>共 <%= RecordCount %> 家</p>
<h4>热门企业</h4>
<%= GetHotCompany(10) %>
<h4>推荐企业</h4>
<%= GetTopCompany(10) %>
</body>
</html>
<% Page_Loaded() %>
