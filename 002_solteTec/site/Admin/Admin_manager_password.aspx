<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_manager_password" %>
<html>
<head><title>修改密码</title></head>
<body>
<form name="form1" method="post" action="Admin_manager_password.aspx">
<input type="hidden" name="_send" value="modify" />
<table>
<tr><th colspan="2">修改密码</th></tr>
<tr><td>旧密码</td><td><input type="password" name="A_oldpass" /></td></tr>
<tr><td>新密码</td><td><input type="password" name="A_passA" /> （不少于6位）</td></tr>
<tr><td>确认新密码</td><td><input type="password" name="A_passB" /></td></tr>
<tr><td></td><td><input type="submit" value="修改" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
