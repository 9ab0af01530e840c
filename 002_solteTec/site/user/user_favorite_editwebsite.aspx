<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_favorite_editwebsite" %>
<html>
<head><title>修改网址收藏</title></head>
<body>
<% If Not mRs.EOF Then %>
<form name="website" method="post" action="user_favorite_editwebsite.aspx">
<input type="hidden" name="addnotepad" value="ok" />
<input type="hidden" name="strid" value="<%= mRs("Id").Value %>" />
<input type="hidden" name="w_userid" value="<%= Server.HtmlEncode("" & mRs("w_userid").Value) %>" />
<table>
<tr><td>网站名称</td><td><input type="text" name="w_name" value="<%= Server.HtmlEncode("" & mRs("w_name").Value) %>" /></td></tr>
<tr><td>网址</td><td><input type="text" name="w_url" value="<%= Server.HtmlEncode("" & mRs("w_url").Value) %>" /></td></tr>
<tr><td>说明</td><td><input type="text" name="w_sm" value="<%= Server.HtmlEncode("" & mRs("w_sm").Value) %>" /></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
<% Else %>
<p>找不到该记录。</p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
