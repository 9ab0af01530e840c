<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_AddClass" %>
<html>
<head><title>添加产品系列</title></head>
<body>
<form name="addclass" method="post" action="User_products_AddClass.aspx">
<input type="hidden" name="send" value="isok" />
<table>
<tr><td>系列名称</td><td><input type="text" name="MC_Name" /></td></tr>
<tr><td>说明</td><td><textarea name="MC_Explain" rows="4" cols="50"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
