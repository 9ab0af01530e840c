<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_company_mail" %>
<html>
<head><title>修改 E-mail</title></head>
<body>
<p>会员类型：<%= AppFun.GetMemberTypeName(CInt(AppFun.IsNull(Member_type, 0))) %></p>
<form name="mail" method="post" action="user_company_mail.aspx">
<input type="hidden" name="send" value="mod" />
E-mail：<input type="text" name="M_Email" value="<%= Server.HtmlEncode("" & rs_power("M_Email").Value) %>" />
<input type="submit" value="保存" />
</form>
</body>
</html>
<% Page_Loaded() %>
