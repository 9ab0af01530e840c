<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_addfriend" %>
<html>
<head><title>加为好友</title></head>
<body>
<form method="post" action="addfriend.aspx?id=<%= Server.UrlEncode("" & f_id) %>">
<input type="hidden" name="action" value="message" />
<input type="hidden" name="recvnmb" value="<%= Server.HtmlEncode("" & f_id) %>" />
<p>请求加 <%= Server.HtmlEncode("" & f_id) %> 为好友，验证信息：</p>
<input type="text" name="saytext" value="你好，我是 <%= Server.HtmlEncode("" & u_id) %>，请加我为好友。" size="50" />
<input type="submit" value="发送" />
</form>
</body>
</html>
<% Page_Loaded() %>
