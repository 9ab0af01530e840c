<%@ Page Language="VB" %>
<html>
<head><title>订购中心</title></head>
<body>
<h3>订购中心</h3>
<form method="get" action="search.aspx">
<input type="text" name="keyword" /> <input type="submit" value="搜索商品" />
</form>
<p><a href="ShoppingCart.aspx">我的购物车</a></p>
<h4>商品分类</h4>
<%= CreateProductClass(1) %>
<h4>最新商品</h4>
<%= CreateShopping(False, Nothing, 10) %>
<h4>推荐商品</h4>
<%= CreateProductTuiJian(1, Nothing, 10) %>
</body>
</html>
<% DBMS.Close() %>
