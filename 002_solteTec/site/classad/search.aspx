<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.classad_search" %>
<html>
<head><title>搜索分类信息</title></head>
<body>
<%= GetListType() %>
<form method="get" action="search.aspx">
<input type="hidden" name="item" value="全部" />
<input type="text" name="keyword" value="<%= Server.HtmlEncode("" & Request("keyword")) %>" /> <input type="submit" value="搜索" />
</form>
<p>共 <%= RecordCount %> 条</p>
<%= RecordList() %>
<%= Pagination() %>
</body>
</html>
<% Page_Loaded() %>
