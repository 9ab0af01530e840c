<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_shopping_manage_order" %>
<html>
<head><title>订单管理</title></head>
<body>
<form method="get" action="Shopping_manage_order.aspx">
关键字 <input type="text" name="key" value="<%= Server.HtmlEncode(Convert.ToString(key)) %>" />
下单时间 <input type="text" name="nowdate" value="<%= Server.HtmlEncode(Convert.ToString(nowdate)) %>" />
<input type="submit" value="搜索" />
</form>
<p><%= AppFun.Pagination(rs) %></p>
<form method="get" action="Shopping_manage_order.aspx">
<table border="1">
<tr><th></th><th>ID</th><th>订单号</th><th>买家</th><th>商品</th><th>卖家</th><th>数量</th><th>金额</th><th>联系人</th><th>电话</th><th>手机</th><th>邮件</th><th>地址</th><th>备注</th><th>下单时间</th><th>操作</th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><input type="checkbox" name="id" value="<%= rs("Id").Value %>" /></td>
<td><%= rs("Id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("OrderFormNum").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("UserName").Value)) %></td>
<td><%= rs("ProductsID").Value %> <%= Server.HtmlEncode(Convert.ToString(rs("P_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_userid").Value)) %></td>
<td><%= rs("ProductsNum").Value %></td>
<td><%= rs("MoneyReceipt").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("ContacterName").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Phone").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Mobile").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Email").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Address").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Remark").Value)) %></td>
<td><a href="Shopping_manage_order.aspx?nowdate=<%= Server.UrlEncode(Convert.ToString(rs("InputTime").Value)) %>"><%= rs("InputTime").Value %></a></td>
<td><a href="Shopping_manage_order.aspx?id=<%= rs("Id").Value %>" onclick="return confirm('删除该订单？');">删除</a></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
<input type="submit" value="删除所选" onclick="return confirm('删除所选订单？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
