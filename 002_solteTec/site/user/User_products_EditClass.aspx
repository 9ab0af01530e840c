<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_EditClass" %>
<html>
<head><title>修改产品系列</title></head>
<body>
<form name="editclass" method="post" action="User_products_EditClass.aspx?Id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="theId" value="<%= Rs("id").Value %>" />
<table>
<tr><td>系列名称</td><td><input type="text" name="MC_Name" value="<%= Server.HtmlEncode("" & Rs("MC_Name").Value) %>" /></td></tr>
<tr><td>说明</td><td><textarea name="MC_Explain" rows="4" cols="50"><%= Server.HtmlEncode("" & Rs("MC_Explain").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
