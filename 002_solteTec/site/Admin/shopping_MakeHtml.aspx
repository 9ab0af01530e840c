<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_shopping_MakeHtml" %>
<html>
<head><title>生成订购信息</title></head>
<body>
<p><a href="Admin_MakeHtml.aspx?action=3&channel=shopping">生成全部订购页</a> | <a href="Admin_MakeHtml.aspx?action=0">生成进度</a></p>
<p><%= AppFun.Pagination(rs, LngPage) %></p>
<table border="1">
<tr><th>ID</th><th>产品</th><th>会员</th><th>静态页</th><th></th></tr>
<% For i As Integer = 1 To rs.PageSize
     If rs.EOF Then Exit For %>
<tr>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("P_userid").Value)) %></td>
<td><%= CheckHtml() %></td>
<td><a href="shopping_MakeHtml.aspx?id=<%= rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rs.MoveNext
   Next %>
</table>
</body>
</html>
<% Page_Loaded() %>
