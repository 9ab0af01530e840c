<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_question_add" %>
<html>
<head><title>我要提问</title></head>
<body>
<form name="question" method="post" action="user_question_add.aspx">
<input type="hidden" name="addnotepad" value="ok" />
<table>
<tr><td>标题</td><td><input type="text" name="title" /></td></tr>
<tr><td>姓名</td><td><input type="text" name="name" value="<%= Server.HtmlEncode("" & Rsm("M_name").Value) %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="sender_email" value="<%= Server.HtmlEncode("" & Rsm("M_email").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="tel" value="<%= Server.HtmlEncode("" & Rsm("M_tel").Value) %>" /></td></tr>
<tr><td>问题</td><td><textarea name="comment" rows="6" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="提交" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
