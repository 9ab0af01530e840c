<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_person_sendmail" %>
<html>
<head><title>发送面试通知</title></head>
<body>
<p>已向 <%= Server.HtmlEncode("" & rename) %>（<%= Server.HtmlEncode("" & username) %>）发送面试通知。<a href="User_work_list.aspx">返回招聘中心</a></p>
</body>
</html>
<% Page_Loaded() %>
