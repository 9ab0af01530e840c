<%@ Page Language="VB" Inherits="solteTec.user_login" %>
<html>
<head><title>会员登录</title></head>
<body>
<%= errmsg %>
<form name="login" method="post" action="login.aspx">
<input type="hidden" name="send" value="login" />
<input type="hidden" name="url" value="<%= Server.HtmlEncode("" & Request.QueryString("url")) %>" />
<table>
<tr><td>会员名</td><td><input type="text" name="Userid" value="<%= Server.HtmlEncode("" & AppFun.GetCookie("myUserid")) %>" /></td></tr>
<tr><td>密码</td><td><input type="password" name="UserPWD" /></td></tr>
<tr><td>验证码</td><td><input type="text" name="Checkcode" /> <img src="../Include/GetCode.aspx" alt="验证码" /></td></tr>
<tr><td></td><td><input type="checkbox" name="ForGet" value="Y" />记住会员名</td></tr>
<tr><td></td><td><input type="submit" value="登录" /> <a href="rega.aspx">注册</a> <a href="../forgetpwd.aspx">忘记密码</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
