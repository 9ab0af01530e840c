<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_Smallclassedit" %>
<html>
<head><title>修改<%= C_sortname %>子栏目</title></head>
<body>
<form method="post" action="Article_Smallclassedit.aspx?channelid=<%= channelid %>&ID=<%= eRs("ID").Value %>">
<input type="hidden" name="Send" value="ok" />
<input type="hidden" name="Bigclassid" value="<%= eRs("Bigclassid").Value %>" />
<table>
<tr><td>子栏目名称</td><td><input type="text" name="Smallname" value="<%= Server.HtmlEncode(Convert.ToString(eRs("Smallname").Value)) %>" /></td></tr>
<tr><td>导航显示</td><td><input type="text" name="nav" value="<%= eRs("nav").Value %>" /></td></tr>
<tr><td>说明</td><td><textarea name="Content" rows="4" cols="60"><%= Server.HtmlEncode(Convert.ToString(eRs("Content").Value)) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /> <a href="Article_classmanage.aspx?channelid=<%= channelid %>">栏目管理</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
