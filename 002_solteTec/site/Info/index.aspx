<%@ Page Language="VB" %>
<html>
<head><title>商业机会</title></head>
<body>
<h3>商业机会</h3>
<form method="get" action="search.aspx">
<input type="text" name="keyword" />
<select name="I_type"><option value="1">供应</option><option value="2">求购</option><option value="3">合作</option><option value="4">代理</option><option value="5">库存</option><option value="6">加工</option></select>
<input type="submit" value="搜索" />
</form>
<h4>行业分类</h4>
<%= CreateInfoClass(InfoType.所有) %>
<h4>最新供应</h4>
<%= CreateInfo(False, Nothing, 10, 1, 30, 1, False, False, True, "M/d", "#999999", 130, 90, InfoType.供应) %>
<h4>最新求购</h4>
<%= CreateInfo(False, Nothing, 10, 1, 30, 1, False, False, True, "M/d", "#999999", 130, 90, InfoType.求购) %>
<h4>推荐商机</h4>
<%= CreateInfo(False, Nothing, 10, 1, 30, 1, True) %>
</body>
</html>
<% DBMS.Close() %>
