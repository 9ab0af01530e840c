<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_company_pay" %>
<html>
<head><title>支付方式</title></head>
<body>
<table border="1">
<tr><th>名称</th><th>开户银行</th><th>类型</th><th>帐号</th><th>默认</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><%= rs("banktitle").Value %></td><td><%= rs("bankname").Value %></td><td><%= rs("Banktype").Value %></td><td><%= rs("banknumber").Value %></td>
<td><% If "" & rs("istrue").Value = "1" Then %>默认<% Else %><a href="User_company_pay.aspx?Action=SetTrue&amp;ID=<%= rs("id").Value %>">设为默认</a><% End If %></td>
<td><a href="User_company_payedit.aspx?id=<%= rs("id").Value %>">修改</a> <a href="User_company_pay.aspx?Action=delbank&amp;id=<%= rs("id").Value %>">删除</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="User_company_pay.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
<form name="addbank" method="post" action="User_company_pay.aspx?Action=SaveAdd">
<table>
<tr><td>名称</td><td><input type="text" name="banktitle" /></td></tr>
<tr><td>开户银行</td><td><input type="text" name="bankname" /></td></tr>
<tr><td>类型</td><td><input type="text" name="Banktype" /></td></tr>
<tr><td>帐号</td><td><input type="text" name="banknumber" /></td></tr>
<tr><td>设为默认</td><td><input type="checkbox" name="istrue" value="1" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
