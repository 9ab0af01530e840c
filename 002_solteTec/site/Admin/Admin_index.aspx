<%@ Page Language="VB" %>
<html>
<head><title>后台管理</title></head>
<frameset cols="200,*">
<frame name="left" src="Admin_left.aspx" />
<frame name="main" src="<%= Server.HtmlEncode(If(String.IsNullOrEmpty(Request.QueryString("url")), "Admin_main.aspx", Request.QueryString("url"))) %>" />
</frameset>
</html>
