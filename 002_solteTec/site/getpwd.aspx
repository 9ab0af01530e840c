<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.getpwd" %>
<html>
<head><title>重设密码</title></head>
<body>
<h3>重设密码</h3>
<form method="post" action="getpwd.aspx?id=<%= Server.UrlEncode("" & Request.QueryString("id")) %>&amp;session=<%= Server.UrlEncode("" & Request.QueryString("session")) %>">
<input type="hidden" name="sendok" value="OK" />
<table>
<tr><td>会员登录名</td><td><input type="text" name="username" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="email" /></td></tr>
<tr><td>真实姓名</td><td><input type="text" name="realname" /></td></tr>
<tr><td>新密码</td><td><input type="password" name="newPassword" /></td></tr>
<tr><td></td><td><input type="submit" value="修改密码" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
