<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_adv_sendproduct" %>
<html>
<head><title>推广产品</title></head>
<body>
<form name="adv" method="post" action="user_adv_sendproduct.aspx?action=add">
<table>
<tr><td>产品</td><td><select name="productsid"><% WriteProductOptions() %></select></td></tr>
<tr><td>推广方式</td><td><select name="p_unitb"><option value="1">推荐产品（<%= Jrs("products_tj").Value %> 积分）</option><option value="3">热门产品（<%= Jrs("products_hot").Value %> 积分）</option></select></td></tr>
<tr><td>到期时间</td><td><input type="text" name="p_dqtime" value="<%= Date.Today.AddMonths(1).ToString("yyyy-MM-dd") %>" /></td></tr>
<tr><td></td><td><input type="submit" value="提交" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
