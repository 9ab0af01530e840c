<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_Smallclassadd" %>
<html>
<head><title>添加<%= C_sortname %>子栏目</title></head>
<body>
<form method="post" action="Article_Smallclassadd.aspx?channelid=<%= channelid %>">
<input type="hidden" name="send" value="ok" />
<table>
<tr><td>所属栏目</td><td><select name="Bigclassid"><%= AppFun.GetChannelBigClassOptions(Channeltype, channelid).Replace("value=""" & Request.QueryString("Bigclassid") & """", "value=""" & Request.QueryString("Bigclassid") & """ selected") %></select></td></tr>
<tr><td>子栏目名称</td><td><input type="text" name="Smallname" /></td></tr>
<tr><td>导航显示</td><td><input type="text" name="nav" value="1" /></td></tr>
<tr><td>说明</td><td><textarea name="Content" rows="4" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /> <a href="Article_classmanage.aspx?channelid=<%= channelid %>">栏目管理</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
