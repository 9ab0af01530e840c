<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_website_addlink" %>
<html>
<head><title>添加友情链接</title></head>
<body>
<form name="link" method="post" action="User_website_addlink.aspx">
<input type="hidden" name="send" value="isok" />

<table>
<tr><td>网站名称</td><td><input type="text" name="L_title" /></td></tr>
<tr><td>网址</td><td><input type="text" name="L_comment" value="http://" /></td></tr>
<tr><td>链接类型</td><td><select name="L_type"><option value="0">文字链接</option><option value="1">图片链接</option></select></td></tr>
<tr><td>Logo 地址</td><td><input type="text" name="L_logo" /></td></tr>
<tr><td>显示</td><td><select name="L_unit"><option value="1">显示</option><option value="0">隐藏</option></select></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
