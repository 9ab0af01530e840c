<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.forgetpwd" %>
<html>
<head><title>找回密码</title></head>
<body>
<h3>找回密码</h3>
<form method="post" action="forgetpwd1.aspx">
<table>
<tr><td>会员登录名</td><td><input type="text" name="M_userid" /></td></tr>
<tr><td></td><td><input type="submit" value="下一步" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
