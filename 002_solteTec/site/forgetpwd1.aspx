<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.forgetpwd1" %>
<html>
<head><title>找回密码</title></head>
<body>
<h3>找回密码</h3>
<form method="post" action="forgetpwd1.aspx?action=getpwd">
<input type="hidden" name="M_userid" value="<%= Server.HtmlEncode("" & M_userid) %>" />
<input type="hidden" name="strid" value="<%= rs("id").Value %>" />
<table>
<tr><td>会员登录名</td><td><%= Server.HtmlEncode("" & rs("M_userid").Value) %></td></tr>
<% If AppFun.NotNull(rs("M_Question").Value) Then %><tr><td>密码提示问题</td><td><%= Server.HtmlEncode("" & rs("M_Question").Value) %></td></tr><% End If %>
<tr><td>注册时填写的 E-mail</td><td><input type="text" name="M_email" /></td></tr>
<tr><td></td><td><input type="submit" value="发送重设密码邮件" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
