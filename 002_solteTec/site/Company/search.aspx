<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.company_search" %>
<html>
<head><title><%= Server.HtmlEncode("" & Keyword) %> - 企业搜索</title></head>
<body>
<%= SearchForm() %>
<p>找到 <%= RecordCount %> 家企业</p>
<%= RecordList() %>
<%= Pagination() %>
<h4>推荐企业</h4>
<%= GetTopCompany(10, Keyword) %>
</body>
</html>
<% Page_Loaded() %>
