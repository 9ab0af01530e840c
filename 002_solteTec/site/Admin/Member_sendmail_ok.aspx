<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_sendmail_ok" %>
<html>
<head><title>邮件发送结果</title></head>
<body>
<p>已发送 <%= S_num %> 封邮件。<a href="Member_send_email.aspx">返回</a></p>
</body>
</html>
<% Page_Loaded() %>
