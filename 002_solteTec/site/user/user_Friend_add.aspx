<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_Friend_add" %>
<html>
<head><title>添加商友</title></head>
<body>
<form name="friend" method="post" action="user_Friend_add.aspx">
<input type="hidden" name="send" value="isok" />
<table>
<tr><td>会员名</td><td><input type="text" name="F_Userid" value="<%= Server.HtmlEncode("" & Request("F_userid")) %>" /></td></tr>
<tr><td>分组</td><td><select name="F_FriendClass"><%= GetMyClass() %></select></td></tr>
<tr><td>验证信息</td><td><textarea name="saytext" rows="4" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发送请求" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
