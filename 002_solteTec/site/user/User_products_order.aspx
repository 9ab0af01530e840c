<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_order" %>
<html>
<head><title>收到的订单</title></head>
<body>
<% If rs.EOF Then %><p>您还没有收到订单。</p><% End If %>
<table border="1">
<tr><th>订单号</th><th>产品</th><th>数量</th><th>联系人</th><th>电话</th><th>下单时间</th><th>状态</th><th></th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><%= rs("OrderFormNum").Value %></td><td><%= rs("P_name").Value %></td><td><%= rs("ProductsNum").Value %></td><td><%= rs("ContacterName").Value %></td><td><%= rs("Phone").Value %></td><td><%= rs("InputTime").Value %></td>
<td><%= Choose(CInt(AppFun.IsNull(rs("Ordertype").Value, 0)) + 1, "未处理", "处理中", "已完成", "已取消") %></td>
<td><a href="User_Order_Detail.aspx?id=<%= rs("id").Value %>">查看</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="User_products_order.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
