<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_templetlist" %>
<html>
<head><title>会员网站模板</title></head>
<body>
<p><a href="Member_template_add.aspx">添加模板</a></p>
<p><%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form method="post" action="Member_templetlist.aspx?action=del">
<table border="1">
<tr><th></th><th>ID</th><th>模板名称</th><th>目录</th><th>说明</th><th>级别</th><th>图片</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("T_templet").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("T_files").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("T_other").Value)) %></td>
<td><%= Rs("T_unit").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("T_pic").Value)) %></td>
<td><a href="Member_template_edit.aspx?id=<%= Rs("id").Value %>">修改</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除选中的模板" onclick="return confirm('确定删除？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
