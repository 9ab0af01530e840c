<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Admin_site_copyright" %>
<html>
<head><title>版权信息、法律声明、关于我们、服务条款</title></head>
<body>
<form name="form1" method="post" action="Admin_site_copyright.aspx">
<input type="hidden" name="strsend" value="isok" />
<input type="hidden" name="id" value="<%= eRs("id").Value %>" />
<table>
<tr><td>版权信息</td><td><textarea name="C_copyright" rows="8" cols="80"><%= Server.HtmlEncode(Convert.ToString(eRs("C_copyright").Value)) %></textarea></td></tr>
<tr><td>法律声明</td><td><textarea name="C_Law" rows="8" cols="80"><%= Server.HtmlEncode(Convert.ToString(eRs("C_Law").Value)) %></textarea></td></tr>
<tr><td>关于我们</td><td><textarea name="C_aboutme" rows="8" cols="80"><%= Server.HtmlEncode(Convert.ToString(eRs("C_aboutme").Value)) %></textarea></td></tr>
<tr><td>服务条款</td><td><textarea name="C_fuwu" rows="8" cols="80"><%= Server.HtmlEncode(Convert.ToString(eRs("C_fuwu").Value)) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
