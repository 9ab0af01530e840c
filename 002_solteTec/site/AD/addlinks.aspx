<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_addlinks" %>
<html>
<head><title>申请友情链接</title></head>
<body>
<h3>申请友情链接</h3>
<form method="post" action="addlinks.aspx?action=add">
<table>
<tr><td>网站名称</td><td><input type="text" name="L_name" /></td></tr>
<tr><td>网址</td><td><input type="text" name="L_url" value="http://" /></td></tr>
<tr><td>链接方式</td><td><select name="L_tw"><option value="0">文字链接</option><option value="1">图片链接</option></select></td></tr>
<tr><td>类别</td><td><input type="text" name="L_type" value="0" /></td></tr>
<tr><td>LOGO 图片</td><td><input type="text" name="L_pic" /></td></tr>
<tr><td></td><td><input type="submit" value="提交申请" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
