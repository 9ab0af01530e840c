<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_channel_manage" %>
<html>
<head><title>频道管理</title></head>
<body>
<p><a href="Channel_add.aspx">添加频道</a></p>
<p><%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<table border="1">
<tr><th>ID</th><th>频道名称</th><th>简称</th><th>目录</th><th>类型</th><th>排序</th><th>状态</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("C_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("C_sortname").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("C_dir").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("Channeltype").Value)) %></td>
<td><%= Rs("ordernum").Value %></td>
<td><%= If(AppFun.IsTrue(Rs("Isdisabled").Value), "停用", "启用") %></td>
<td><a href="Channel_edit.aspx?id=<%= Rs("id").Value %>">修改</a>
 | <a href="Channel_action.aspx?Action=1&Id=<%= Rs("id").Value %>">上移</a>
 | <a href="Channel_action.aspx?Action=2&Id=<%= Rs("id").Value %>">下移</a>
 | <% If AppFun.IsTrue(Rs("Isdisabled").Value) Then %><a href="Channel_action.aspx?Action=4&Id=<%= Rs("id").Value %>">启用</a><% Else %><a href="Channel_action.aspx?Action=3&Id=<%= Rs("id").Value %>">停用</a><% End If %>
 | <a href="Article_Manage.aspx?channelid=<%= Rs("id").Value %>">内容管理</a>
 | <a href="Article_classmanage.aspx?channelid=<%= Rs("id").Value %>">栏目</a>
 | <a href="channel_manage.aspx?action=del&id=<%= Rs("id").Value %>" onclick="return confirm('删除频道及其全部内容？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
</body>
</html>
<% Page_Loaded() %>
