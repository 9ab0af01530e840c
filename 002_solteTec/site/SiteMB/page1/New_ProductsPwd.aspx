<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_New_ProductsPwd" %>
<html>
<head><title>加密产品</title></head>
<body>
<p><a href="index.html">首页</a></p>
<p><%= Server.HtmlEncode("" & Request.QueryString("Strerr")) %></p>
<form method="post" action="New_ProductsPwd.aspx?userid=<%= Server.UrlEncode("" & Request("userid")) %>">
<input type="hidden" name="Strsend" value="isok" />
查看加密产品请输入密码：<input type="password" name="safe_pwd" />
<input type="submit" value="进入" />
</form>
</body>
</html>
<% Page_Loaded() %>
