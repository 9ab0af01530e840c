<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.shopping_ShoppingCart" %>
<html>
<head><title>购物车</title></head>
<body>
<h3>购物车</h3>
<% If rs Is Nothing Then %>
<p>您的购物车是空的。<a href="index.aspx">继续购物</a></p>
<% Else %>
<form name="cart" method="post" action="ShoppingCart.aspx">
<table border="1">
<tr><th></th><th>商品</th><th>型号</th><th>产地</th><th>公司</th><th>单价</th><th>数量</th><th>小计</th></tr>
<% Do While Not rs.EOF
     InitProductInfo() %>
<tr><td><input type="checkbox" name="ID" value="<%= rs("id").Value %>" /></td>
<td><a href="detail.aspx?id=<%= rs("id").Value %>"><%= Server.HtmlEncode("" & rs("P_name").Value) %></a></td>
<td><%= Server.HtmlEncode("" & rs("P_pattern").Value) %></td>
<td><%= Server.HtmlEncode("" & rs("P_from").Value) %></td>
<td><%= Server.HtmlEncode("" & rs("C_name").Value) %></td>
<td><%= rs("P_price").Value %></td>
<td><input type="text" name="amount" size="4" value="<%= Amount %>" /></td>
<td><%= SumPrice %></td></tr>
<% rs.MoveNext() : Loop %>
</table>
<p>合计：<%= Cart.GetSumPrice() %> 元</p>
<input type="submit" value="更新数量" />
<input type="submit" value="删除选中商品" onclick="this.form.action='ShoppingCart.aspx?action=del';" />
</form>
<h4>填写订单</h4>
<p>卖家：<%= receiver %></p>
<form name="order" method="post" action="send.aspx">
<input type="hidden" name="to" value="<%= Server.HtmlEncode("" & receiverMail) %>" />
<% Dim hasMember As Boolean = Not rs_date.EOF %>
<table>
<tr><td>公司名称</td><td><input type="text" name="company" value="<% If hasMember Then %><%= Server.HtmlEncode("" & rs_date("C_Name").Value) %><% End If %>" /></td></tr>
<tr><td>联系人</td><td><input type="text" name="name" value="<% If hasMember Then %><%= Server.HtmlEncode("" & rs_date("M_name").Value) %><% End If %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="Tel" value="<% If hasMember Then %><%= Server.HtmlEncode("" & rs_date("M_Tel").Value) %><% End If %>" /></td></tr>
<tr><td>手机</td><td><input type="text" name="M_Combined" value="<% If hasMember Then %><%= Server.HtmlEncode("" & rs_date("M_Combined").Value) %><% End If %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="email" value="<% If hasMember Then %><%= Server.HtmlEncode("" & rs_date("M_Email").Value) %><% End If %>" /></td></tr>
<tr><td>地址</td><td><input type="text" name="M_Adder" value="<% If hasMember Then %><%= Server.HtmlEncode("" & rs_date("M_Adder").Value) %><% End If %>" /></td></tr>
<tr><td>邮编</td><td><input type="text" name="ZipCode" value="<% If hasMember Then %><%= Server.HtmlEncode("" & rs_date("M_Zipcode").Value) %><% End If %>" /></td></tr>
<tr><td>发票</td><td><select name="NeedInvoice"><option value="0">不需要</option><option value="1">需要</option></select> 抬头 <input type="text" name="InvoiceContent" /></td></tr>
<tr><td>备注</td><td><textarea name="body" rows="4" cols="50"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="提交订单" /></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
