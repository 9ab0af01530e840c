<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_info_makejs" %>
<html>
<head><title>商机JS调用管理</title></head>
<body>
<p><%= AppFun.Pagination(rs, AppFun.IsNull(Request("page"), 1)) %></p>
<table border="1">
<tr><th>ID</th><th>JS名称</th><th>分类</th><th>类型</th><th>条数</th><th>每行</th><th>字数</th><th>操作</th></tr>
<% For i As Integer = 1 To rs.PageSize
     If rs.EOF Then Exit For %>
<tr>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Title").Value)) %></td>
<td><%= rs("bigclassid").Value %> / <%= rs("smlclassid").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Strtype").Value)) %></td>
<td><%= rs("Num").Value %></td>
<td><%= rs("Hnum").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Text").Value)) %></td>
<td><a href="info_editjs.aspx?id=<%= rs("id").Value %>">修改</a> | <a href="info_makejs.aspx?action=del&id=<%= rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rs.MoveNext
   Next %>
</table>
<h3>添加JS调用</h3>
<form method="post" action="info_makejs.aspx?action=save">
<table>
<tr><td>JS名称</td><td><input type="text" name="Title" value="" /></td></tr>
<tr><td>分类</td><td>大类ID <input type="text" name="bigclassid" size="5" value="0" /> 小类ID <input type="text" name="smlclassid" size="5" value="0" />（0 为全部）</td></tr>
<tr><td>信息类型</td><td><select name="Strtype"><option value="0">全部</option><% For t As Integer = 1 To 6 %><option value="<%= t %>" ><%= AppFun.GetInfoTypeName(t) %></option><% Next %></select></td></tr>
<tr><td>显示方式</td><td><select name="pictype"><option value="0">文字</option><option value="1" >图片</option></select>
 显示类型名 <select name="showstrtype"><option value="0">否</option><option value="1" >是</option></select>
 打开方式 <input type="text" name="view" size="8" value="" /></td></tr>
<tr><td>条件</td><td><input type="checkbox" name="tuijian" value="1"  />推荐 <input type="checkbox" name="hot" value="1"  />热门</td></tr>
<tr><td>调用条数</td><td><input type="text" name="Num" size="5" value="10" /> 每行显示 <input type="text" name="Hnum" size="5" value="1" /> 显示字数 <input type="text" name="Text" size="5" value="20" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
