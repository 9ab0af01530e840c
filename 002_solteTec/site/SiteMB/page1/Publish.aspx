<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Publish" %>
<html>
<head><title>发表评价</title></head>
<body>
<p><a href="index.html">首页</a> | <a href="Appraise.aspx?userid=<%= Server.UrlEncode("" & userid) %>">客户评价</a></p>
<form method="post" action="Publish.aspx?userid=<%= Server.UrlEncode("" & userid) %>">
<input type="hidden" name="action" value="add" />
<input type="hidden" name="struserid" value="<%= Server.HtmlEncode("" & userid) %>" />
<table border="1">
<tr><td>评价</td><td><input type="radio" name="A_appraise" value="1" checked="checked" />好评 <input type="radio" name="A_appraise" value="2" />中评 <input type="radio" name="A_appraise" value="3" />差评</td></tr>
<tr><td>评价人</td><td><input type="text" name="A_man" value="<%= Server.HtmlEncode("" & AppConst.CookieUserID) %>" /></td></tr>
<tr><td>内容</td><td><textarea name="A_content" cols="50" rows="5"></textarea></td></tr>
</table>
<input type="submit" value="发表" />
</form>
</body>
</html>
<% Page_Loaded() %>
