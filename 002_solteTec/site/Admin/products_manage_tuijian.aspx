<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_products_manage_tuijian" %>
<html>
<head><title>推荐产品</title></head>
<body>
<p><a href="products_manage_passed.aspx">已审核产品</a> | <a href="products_manage_nopass.aspx">未审核产品</a> | <a href="products_manage_tuijian.aspx">推荐产品</a> | <a href="products_manage_hot.aspx">热门产品</a> | <a href="products_makehtml.aspx">生成产品页</a></p>
<p><%= AppFun.Pagination(rs) %></p>
<table border="1">
<tr><th>ID</th><th>名称</th><th>会员</th><th>公司</th><th>推广月数</th><th>申请时间</th><th>扣点审核</th><th>操作</th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("C_name").Value)) %></td>
<td><%= rs("p_dqtime").Value %></td>
<td><%= rs("p_tjtime").Value %></td>
<td><% If AppFun.IsNull(rs("p_tjunit").Value, 0) = 1 Then %>已审核<% Else %><a href="products_manage_tuijian.aspx?action=ok&id=<%= rs("id").Value %>">审核并扣点</a><% End If %></td>
<td><a href="products_manage_tuijian.aspx?action=del&id=<%= rs("id").Value %>" onclick="return confirm('取消该产品的推广？');">取消推广</a></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
