<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_case_manger" %>
<html>
<head><title>成功案例管理</title></head>
<body>
<p><%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form method="post" action="case_manger.aspx?action=delall">
<table border="1">
<tr><th></th><th>ID</th><th>名称</th><th>链接</th><th>推荐</th><th>置顶</th><th>更新时间</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("siteurl").Value)) %></td>
<td><%= If(AppFun.IsTrue(Rs("unit").Value), "是", "否") %></td>
<td><%= If(AppFun.IsTrue(Rs("ontop").Value), "是", "否") %></td>
<td><%= Rs("updatetime").Value %></td>
<td><a href="case_edit.aspx?id=<%= Rs("id").Value %>">修改</a> | <a href="case_manger.aspx?action=del&id=<%= Rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除选中的案例" onclick="return confirm('确定删除？');" />
</form>
<h3>添加成功案例</h3>
<form method="post" action="case_manger.aspx?action=save">
<table>
<tr><td>名称</td><td><input type="text" name="title" /></td></tr>
<tr><td>链接地址</td><td><input type="text" name="siteurl" value="http://" /></td></tr>
<tr><td>图片</td><td><input type="text" name="upphoto" /></td></tr>
<tr><td>推荐</td><td><select name="unit"><option value="1">是</option><option value="0">否</option></select> 置顶 <select name="ontop"><option value="0">否</option><option value="1">是</option></select></td></tr>
<tr><td>说明</td><td><textarea name="Comment" rows="4" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
