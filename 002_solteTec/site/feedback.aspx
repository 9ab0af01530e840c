<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Question" %>
<html>
<head><title>留言板</title></head>
<body>
<h3>留言板</h3>
<form method="get" action="feedback.aspx">
关键字 <input type="text" name="keyword" value="<%= Server.HtmlEncode("" & keyword) %>" /> <input type="submit" value="搜索" />
</form>
<table border="1">
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><b><%= Server.HtmlEncode("" & rs("title").Value) %></b> —— <%= Server.HtmlEncode("" & rs("name").Value) %> <%= rs("f_datetime").Value %></td></tr>
<tr><td><%= Server.HtmlEncode("" & rs("comment").Value) %></td></tr>
<% If AppFun.NotNull(rs("recontent").Value) Then %><tr><td>回复：<%= rs("recontent").Value %></td></tr><% End If %>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p><%= AppFun.Pagination(rs) %></p>
<h3>发表留言</h3>
<form method="post" action="feedback.aspx?action=send">
<table>
<tr><td>姓名</td><td><input type="text" name="name" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="email" /></td></tr>
<tr><td>电话</td><td><input type="text" name="tel" /></td></tr>
<tr><td>主题</td><td><input type="text" name="subject" /></td></tr>
<tr><td>内容</td><td><textarea name="content" rows="6" cols="50"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="提交" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
