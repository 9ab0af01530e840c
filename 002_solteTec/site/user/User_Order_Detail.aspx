<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.User_User_Order_Detail" %>
<html>
<head><title>订单详情</title></head>
<body>
<% If rse.EOF Then %>
<p>找不到相应记录！<a href="User_products_order.aspx">返回</a></p>
<% Else %>
<table border="1">
<tr><td>订单号</td><td><%= rse("OrderFormNum").Value %></td></tr>
<tr><td>产品</td><td><%= rse("P_name").Value %>（单价 <%= rse("P_price").Value %>）</td></tr>
<tr><td>数量</td><td><%= rse("ProductsNum").Value %></td></tr>
<tr><td>金额</td><td><%= rse("MoneyReceipt").Value %></td></tr>
<tr><td>付款方式</td><td><%= rse("PaymentType").Value %></td></tr>
<tr><td>联系人</td><td><%= rse("ContacterName").Value %></td></tr>
<tr><td>电话</td><td><%= rse("Phone").Value %></td></tr>
<tr><td>手机</td><td><%= rse("Mobile").Value %></td></tr>
<tr><td>E-mail</td><td><%= rse("Email").Value %></td></tr>
<tr><td>地址</td><td><%= rse("Address").Value %> <%= rse("ZipCode").Value %></td></tr>
<tr><td>发票</td><td><%= rse("NeedInvoice").Value %> <%= rse("InvoiceContent").Value %></td></tr>
<tr><td>备注</td><td><%= rse("Remark").Value %></td></tr>
<tr><td>下单时间</td><td><%= rse("InputTime").Value %></td></tr>
<tr><td>处理时间</td><td><%= rse("Begintime").Value %></td></tr>
</table>
<form name="order" method="post" action="User_Order_Detail.aspx?id=<%= rse("id").Value %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="Id" value="<%= rse("id").Value %>" />
状态：<select name="Ordertype"><% For t As Integer = 0 To 3 %><option value="<%= t %>" <% If "" & rse("Ordertype").Value = t.ToString() Then %>selected="selected"<% End If %>><%= Choose(t + 1, "未处理", "处理中", "已完成", "已取消") %></option><% Next %></select>
<input type="submit" value="修改" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
