<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.shopping_sendform" %>
<html>
<head><title>推荐给朋友</title></head>
<body>
<h3>推荐给朋友</h3>
<form method="post" action="sendform_msg.aspx">
<input type="hidden" name="strurl" value="<%= Server.HtmlEncode("" & Request.QueryString("url")) %>" />
<table>
<tr><td>您的姓名</td><td><input type="text" name="fromname" /></td></tr>
<tr><td>您的 E-mail</td><td><input type="text" name="Frommail" /></td></tr>
<tr><td>朋友的 E-mail</td><td><input type="text" name="mailto1" /></td></tr>
<tr><td>抄送</td><td><input type="text" name="mailto2" /></td></tr>
<tr><td>标题</td><td><input type="text" name="title" value="我向您推荐一个商品" /></td></tr>
<tr><td>验证码</td><td><input type="text" name="Checkcode" /> <img src="../Include/GetCode.aspx" alt="验证码" /></td></tr>
<tr><td>内容</td><td><textarea name="mailContent" rows="6" cols="50"><%= Server.HtmlEncode("" & Request.QueryString("url")) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发送" /></td></tr>
</table>
</form>
</body>
</html>
