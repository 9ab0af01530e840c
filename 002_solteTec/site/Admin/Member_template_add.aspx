<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Member_template_add" %>
<html>
<head><title>添加会员网站模板</title></head>
<body>
<form method="post" action="Member_template_add.aspx">
<input type="hidden" name="send" value="ok" />
<table>
<tr><td>模板名称</td><td><input type="text" name="T_templet" value="" /></td></tr>
<tr><td>模板目录</td><td><input type="text" name="T_files" value="" /> （Sitemb 下的文件夹名）</td></tr>
<tr><td>说明</td><td><input type="text" name="T_other" value="" /></td></tr>
<tr><td>会员级别</td><td><input type="text" name="T_unit" value="6" /></td></tr>
<tr><td>预览图片</td><td><input type="text" name="T_pic" value="" /></td></tr>
<tr><td>首页模板</td><td><textarea name="T_info" rows="20" cols="100"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /> <a href="Member_templetlist.aspx">模板列表</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
