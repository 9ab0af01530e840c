<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_regb" %>
<html>
<head><title>注册结果</title></head>
<body>
<p><%= M_user %></p>
<p>E-mail：<%= Server.HtmlEncode("" & M_email) %></p>
<p><%= M_information %></p>
<p><a href="login.aspx">会员登录</a></p>
</body>
</html>
<% Page_Loaded() %>
