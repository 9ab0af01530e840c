<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_changepwd" %>
<html>
<head><title>修改密码</title></head>
<body>
<p><a href="main.aspx">个人求职中心</a></p>
<form method="post" action="changepwd.aspx">
<table border="1">
<tr><td>原密码</td><td><input type="password" name="pwd" /></td></tr>
<tr><td>新密码</td><td><input type="password" name="newpwd" /></td></tr>
</table>
<input type="submit" value="修改" />
</form>
</body>
</html>
<% Page_Loaded() %>
