<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_login" %>
<html>
<head><title>网上商务通登录</title></head>
<body>
<form method="post" action="login.aspx">
<input type="hidden" name="send" value="login" />
<input type="hidden" name="url" value="<%= Server.HtmlEncode("" & Request("url")) %>" />
<table border="1">
<tr><td>用户名</td><td><input type="text" name="Userid" value="<%= Server.HtmlEncode("" & AppFun.GetCookie("myUserid")) %>" /></td></tr>
<tr><td>密码</td><td><input type="password" name="UserPWD" /></td></tr>
<tr><td>验证码</td><td><input type="text" name="Checkcode" /> <img src="../Include/GetCode.aspx" alt="" /><input type="hidden" name="B_code" value="true" /></td></tr>
<tr><td colspan="2"><input type="checkbox" name="ForGet" value="Y" />记住用户名</td></tr>
</table>
<input type="submit" value="登录" />
</form>
<p><a href="../user/rega.aspx">注册会员</a></p>
</body>
</html>
<% Page_Loaded() %>
