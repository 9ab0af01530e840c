<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.shopping_sendform_msg" %>
<html>
<head><title>推荐给朋友</title></head>
<body>
<p>邮件已发送。</p>
<p><a href="index.aspx">返回订购中心</a></p>
</body>
</html>
<% Page_Loaded() %>
