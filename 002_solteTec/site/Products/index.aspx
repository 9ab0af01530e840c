<%@ Page Language="VB" %>
<html>
<head><title>产品展厅</title></head>
<body>
<h3>产品展厅</h3>
<form method="get" action="search.aspx">
<input type="text" name="keyword" /> <input type="submit" value="搜索产品" />
</form>
<h4>产品分类</h4>
<%= CreateProductClass(0) %>
<h4>最新产品</h4>
<%= CreateProducts(False, Nothing, 10) %>
<h4>推荐产品</h4>
<%= CreateProductTuiJian(0, Nothing, 10) %>
</body>
</html>
<% DBMS.Close() %>
