<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Classad_type" %>
<html>
<head><title>分类广告类别</title></head>
<body>
<p><a href="Classad_list.aspx">全部广告</a> | <a href="Classad_nopass.aspx">未审核</a> | <a href="Classad_add.aspx">发布广告</a> | <a href="Classad_type.aspx">类别管理</a> | <a href="Classad_fixtype.aspx">合并类别</a></p>
<table border="1">
<tr><th>ID</th><th>名称</th><th>排序</th><th>首页显示</th><th>颜色</th><th>操作</th></tr>
<% Do While Not Rs.EOF %>
<tr><form method="post" action="Classad_type.aspx?action=edit&id=<%= Rs("id").Value %>">
<td><%= Rs("id").Value %></td>
<td><input type="text" name="name" value="<%= Server.HtmlEncode(Convert.ToString(Rs("name").Value)) %>" /></td>
<td><input type="text" name="indexid" size="4" value="<%= Rs("indexid").Value %>" /></td>
<td><input type="text" name="indexshow" size="4" value="<%= Server.HtmlEncode(Convert.ToString(Rs("indexshow").Value)) %>" /></td>
<td><span style="color:<%= Rs("titlecolor").Value %>;background:<%= Rs("trcolor").Value %>"><%= Rs("titlecolor").Value %></span> <select name="colorshow"><option value="">不变</option><option value="1">红</option><option value="2">绿</option><option value="3">蓝</option><option value="4">紫</option></select></td>
<td><input type="submit" value="修改" /> <a href="Classad_type.aspx?action=del&name=<%= Server.UrlEncode(Convert.ToString(Rs("name").Value)) %>" onclick="return confirm('删除该类别及其下全部广告？');">删除</a></td>
</form></tr>
<% Rs.MoveNext : Loop %>
</table>
<form method="post" action="Classad_type.aspx?action=add">
新类别 <input type="text" name="name" /> 排序 <input type="text" name="indexid" size="4" value="0" /> 首页显示 <input type="text" name="indexshow" size="4" value="1" />
颜色 <select name="colorshow"><option value="1">红</option><option value="2">绿</option><option value="3">蓝</option><option value="4">紫</option></select>
<input type="submit" value="添加" />
</form>
</body>
</html>
<% Page_Loaded() %>
