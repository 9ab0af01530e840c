<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Info_send_msg" %>
<html>
<head><title>询价已发送</title></head>
<body>
<p>您的询价已发送。</p>
<p><a href="index.aspx">返回商业机会</a></p>
</body>
</html>
<% Page_Loaded() %>
