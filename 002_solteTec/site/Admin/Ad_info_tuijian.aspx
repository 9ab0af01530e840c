<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Ad_info_tuijian" %>
<html>
<head><title>推荐信息</title></head>
<body>
<p><%= AppFun.Pagination(Rs.PageCount, CInt(AppFun.IsNull(Request("page"), 1)), Rs.RecordCount, Rs.PageSize, "&action=list") %></p>
<form method="post" action="Ad_info_tuijian.aspx?action=delall">
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>链接</th><th>推荐</th><th>颜色</th><th>说明</th><th>时间</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("i_title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("i_turl").Value)) %></td>
<td><%= If(AppFun.IsTrue(Rs("i_ontop").Value), "是", "否") %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("i_color").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("i_comment").Value)) %></td>
<td><%= Rs("i_datatime").Value %></td>
<td><a href="Ad_info_edit.aspx?id=<%= Rs("id").Value %>">修改</a> | <a href="Ad_info_tuijian.aspx?action=del&id=<%= Rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除选中的信息" onclick="return confirm('确定删除？');" />
</form>
<h3>添加推荐信息</h3>
<form method="post" action="Ad_info_tuijian.aspx?action=save">
<table>
<tr><td>标题</td><td><input type="text" name="i_title" /></td></tr>
<tr><td>链接</td><td><input type="text" name="i_turl" value="http://" /></td></tr>
<tr><td>推荐</td><td><select name="i_ontop"><option value="1">是</option><option value="0">否</option></select></td></tr>
<tr><td>颜色</td><td><input type="text" name="i_color" /></td></tr>
<tr><td>说明</td><td><textarea name="i_comment" rows="3" cols="50"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
