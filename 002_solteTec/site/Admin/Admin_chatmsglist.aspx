<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_chatmsglist" %>
<html>
<head><title>聊天记录</title></head>
<body>
<form method="get" action="Admin_chatmsglist.aspx">
关键字 <input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("keyword"))) %>" /> <input type="submit" value="查找" />（内容、发送人、接收人、IP）
</form>
<p><%= AppFun.Pagination(Rs.PageCount, CInt(AppFun.IsNull(Request("page"), 1)), Rs.RecordCount, Rs.PageSize, "&keyword=" & HttpUtility.UrlEncode(Convert.ToString(Request.QueryString("keyword")))) %></p>
<form method="post" action="Admin_chatmsglist.aspx">
<table border="1">
<tr><th></th><th>ID</th><th>发送人</th><th>接收人</th><th>内容</th><th>IP</th><th>时间</th><th>已读</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("msg_id").Value %>" /></td>
<td><%= Rs("msg_id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("sendnmb").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("recvnmb").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("message").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("ip").Value)) %></td>
<td><%= Rs("wdate").Value %></td>
<td><%= If(AppFun.IsTrue(Rs("ifread").Value), "否", "是") %></td>
<td><a href="Admin_chatmsglist.aspx?id=<%= Rs("msg_id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除选中的记录" onclick="return confirm('确定删除？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
