<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_Password" %>
<html>
<head><title>产品加密密码</title></head>
<body>
<p>访问加密产品时需要输入此密码。</p>
<form name="pwd" method="post" action="User_products_Password.aspx">
<input type="hidden" name="send" value="isok" />
密码：<input type="text" name="M_safepwd" value="<%= Server.HtmlEncode("" & safepwd) %>" />
<input type="submit" value="保存" />
</form>
</body>
</html>
<% Page_Loaded() %>
