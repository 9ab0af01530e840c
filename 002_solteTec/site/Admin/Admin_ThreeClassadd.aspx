<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_ThreeClassadd" %>
<html>
<head><title>添加三级分类</title></head>
<body>
<form method="post" action="Admin_Classaction.aspx?action=Three_add">
<input type="hidden" name="SmallClassID" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("id"))) %>" />
<table>
<tr><td>名称</td><td><input type="text" name="ClassName" /></td></tr>
<tr><td>排序</td><td><input type="text" name="Numorder" value="<%= num %>" /></td></tr>
<tr><td>列表模板</td><td><input type="text" name="three_templet" /> （如 three.html）</td></tr>
<tr><td>详细页模板</td><td><input type="text" name="detail_templet" /> （如 detail.html）</td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
