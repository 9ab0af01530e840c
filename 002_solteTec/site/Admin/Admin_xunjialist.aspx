<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_xunjialist" %>
<html>
<head><title>询价管理</title></head>
<body>
<form method="get" action="Admin_xunjialist.aspx">
关键字 <input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("keyword"))) %>" /> <input type="submit" value="查找" />（发件人邮箱、收件人邮箱、标题）
</form>
<p><%= AppFun.Pagination(Rs.PageCount, CInt(AppFun.IsNull(Request("page"), 1)), Rs.RecordCount, Rs.PageSize, "&keyword=" & HttpUtility.UrlEncode(Convert.ToString(Request.QueryString("keyword")))) %></p>
<form method="post" action="Admin_xunjialist.aspx">
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>询价人</th><th>询价人邮箱</th><th>收件人邮箱</th><th>电话</th><th>时间</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("Formname").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("Formemail").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("toemail").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("Tel").Value)) %></td>
<td><%= Rs("s_date").Value %></td>
<td><a href="Admin_xunjiaedit.aspx?id=<%= Rs("id").Value %>">查看</a> | <a href="Admin_xunjialist.aspx?id=<%= Rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除选中的询价" onclick="return confirm('确定删除？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
