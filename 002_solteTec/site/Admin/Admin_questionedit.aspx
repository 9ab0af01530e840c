<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_questionedit" %>
<html>
<head><title>回复留言</title></head>
<body>
<% If Rs.EOF Then %>
<p>未找到该留言。<a href="Admin_questionlist.aspx">返回</a></p>
<% Else %>
<form method="post" action="Admin_questionedit.aspx?id=<%= Rs("id").Value %>&act=save">
<table>
<tr><td>留言人</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("name").Value)) %>（<%= Server.HtmlEncode(Convert.ToString(Rs("uid").Value)) %>）
 电话 <%= Server.HtmlEncode(Convert.ToString(Rs("tel").Value)) %> 邮箱 <%= Server.HtmlEncode(Convert.ToString(Rs("sender_email").Value)) %> 时间 <%= Rs("f_datetime").Value %></td></tr>
<tr><td>主题</td><td><input type="text" name="title" size="50" value="<%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %>" /></td></tr>
<tr><td>内容</td><td><textarea name="comment" rows="5" cols="60"><%= Server.HtmlEncode(Convert.ToString(Rs("comment").Value)) %></textarea></td></tr>
<tr><td>审核</td><td><select name="pass"><option value="1">已审</option><option value="0"<%= If(AppFun.IsTrue(Rs("pass").Value), "", " selected") %>>未审</option></select></td></tr>
<tr><td>回复</td><td><textarea name="recontent" rows="5" cols="60"><%= Server.HtmlEncode(Convert.ToString(Rs("recontent").Value)) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /> <a href="Admin_questionlist.aspx">返回</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
