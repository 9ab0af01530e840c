<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_Recyclebin" %>
<html>
<head><title><%= C_sortname %>回收站</title></head>
<body>
<p><a href="Article_Manage.aspx?channelid=<%= channelid %>"><%= C_sortname %>管理</a></p>
<p><%= passedname %> <%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form name="list" method="post" action="Article_action.aspx?action=backdel&channelid=<%= channelid %>">
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>栏目</th><th>点击</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td title="<%= Server.HtmlEncode(GetCoNewsTitle()) %>"><%= Server.HtmlEncode(Convert.ToString(Rs("Title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("ClassName").Value)) %></td>
<td><%= Rs("hits").Value %></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="还原" />
<input type="submit" value="彻底删除" onclick="this.form.action='Article_action.aspx?action=TotallyDel&channelid=<%= channelid %>';return confirm('彻底删除？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
