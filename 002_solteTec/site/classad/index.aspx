<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.classad_index" %>
<html>
<head><title>分类信息</title></head>
<body>
<h3>分类信息</h3>
<form method="get" action="search.aspx">
<input type="hidden" name="item" value="全部" />
<input type="text" name="keyword" /> <input type="submit" value="搜索" />
</form>
<%= GetListType() %>
<%= GetClassAdDir() %>
</body>
</html>
<% DBMS.Close() %>
