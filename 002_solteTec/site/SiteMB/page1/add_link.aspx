<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_add_link" %>
<html>
<head><title>申请友情链接</title></head>
<body>
<p><a href="index.html">首页</a></p>
<form method="post" action="add_link.aspx?userid=<%= Server.UrlEncode("" & userid) %>">
<input type="hidden" name="send" value="isok" />
<table border="1">
<tr><td>网站名称</td><td><input type="text" name="L_title" /></td></tr>
<tr><td>网址</td><td><input type="text" name="L_comment" value="http://" /></td></tr>
<tr><td>链接类型</td><td><input type="radio" name="L_type" value="0" checked="checked" />文字 <input type="radio" name="L_type" value="1" />图片</td></tr>
<tr><td>LOGO 文件</td><td><input type="text" name="L_logo" /></td></tr>
</table>
<input type="submit" value="提交申请" />
</form>
</body>
</html>
<% Page_Loaded() %>
