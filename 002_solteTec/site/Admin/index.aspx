<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Index" %>
<html>
<head><title>管理员登录</title></head>
<body>
<form name="login" method="post" action="Admin_check.aspx?send=login">
<table>
<tr><td>用户名</td><td><input type="text" name="A_userid" /></td></tr>
<tr><td>密码</td><td><input type="password" name="A_pass" /></td></tr>
<tr><td>安全码</td><td><input type="text" name="lngsafetynumber" /> <img src="../Include/GetCode.aspx" alt="安全码" /></td></tr>
<tr><td></td><td><input type="submit" value="登录" /></td></tr>
</table>
</form>
</body>
</html>
