<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.classad_type" %>
<html>
<head><title><%= Server.HtmlEncode("" & thename) %> - 分类信息</title></head>
<body>
<%= GetListType() %>
<h3><%= Server.HtmlEncode(AppFun.IsNull(thename, "全部")) %></h3>
<%= RecordList() %>
<%= Pagination() %>
</body>
</html>
<% Page_Loaded() %>
