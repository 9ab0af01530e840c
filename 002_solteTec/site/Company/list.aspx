<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.company_list" %>
<html>
<head><title><%= BigClassName %> - 企业大全</title></head>
<body>
<h3><%= BigClassName %></h3>
<%= SearchForm() %>
<%= GetSmallList(4) %>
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
