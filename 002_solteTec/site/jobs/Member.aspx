<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_Member" %>
<html>
<head><title>个人求职注册</title></head>
<body>
<p><a href="index.aspx">人才频道</a></p>
<form method="post" action="Member.aspx">
<input type="hidden" name="send" value="isok" />
<table border="1">
<tr><td>用户名</td><td><input type="text" name="uname" /></td></tr>
<tr><td>密码</td><td><input type="password" name="pwd" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="email" /></td></tr>
</table>
<input type="submit" value="注册" />
</form>
</body>
</html>
<% Page_Loaded() %>
