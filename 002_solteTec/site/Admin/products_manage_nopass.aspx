<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_products_manage_nopass" %>
<html>
<head><title>未审核产品</title></head>
<body>
<p><a href="products_manage_passed.aspx">已审核产品</a> | <a href="products_manage_nopass.aspx">未审核产品</a> | <a href="products_manage_tuijian.aspx">推荐产品</a> | <a href="products_manage_hot.aspx">热门产品</a> | <a href="products_makehtml.aspx">生成产品页</a></p>
<p><%= AppFun.Pagination(rs) %></p>
<form method="get" action="products_manage_nopass.aspx">
<table border="1">
<tr><th></th><th>ID</th><th>名称</th><th>型号</th><th>价格</th><th>会员</th><th>公司</th><th>审核</th><th>推荐</th><th>操作</th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><input type="checkbox" name="id" value="<%= rs("id").Value %>" /></td>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_pattern").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_price").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_userid").Value)) %></td>
<td><a href="<%= GetCompanyUrl() %>" target="_blank"><%= Server.HtmlEncode(Convert.ToString(rs("C_name").Value)) %></a></td>
<td><%= If(AppFun.IsNull(rs("P_unit").Value, 0) = 1, "已审核", "未审核") %></td>
<td><%= If(AppFun.IsNull(rs("P_unitb").Value, 0) = 1, "推荐", If(AppFun.IsNull(rs("P_unitb").Value, 0) = 3, "热门", "")) %></td>
<td><a href="products_manage_set.aspx?id=<%= rs("id").Value %>&page=<%= rs.CurrentPage %>">设置</a> | <a href="products_manage_edit.aspx?id=<%= rs("id").Value %>">修改</a> | <a href="products_manage_nopass.aspx?id=<%= rs("id").Value %>" onclick="return confirm('删除该产品？');">删除</a></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
<input type="submit" value="删除所选" onclick="return confirm('删除所选产品？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
