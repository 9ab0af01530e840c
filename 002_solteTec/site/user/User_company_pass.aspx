<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_company_pass" %>
<html>
<head><title>修改密码</title></head>
<body>
<form name="pass" method="post" action="User_company_pass.aspx">
<input type="hidden" name="send" value="mod" />
<table>
<tr><td>旧密码</td><td><input type="password" name="OldM_Password" /></td></tr>
<tr><td>新密码</td><td><input type="password" name="M_Password" /></td></tr>
<tr><td></td><td><input type="submit" value="修改" /></td></tr>
</table>
</form>
</body>
</html>
