<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Member_template_edit" %>
<html>
<head><title>修改会员网站模板</title></head>
<body>
<form method="post" action="Member_template_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table>
<tr><td>模板名称</td><td><input type="text" name="T_templet" value="<%= Server.HtmlEncode(Convert.ToString(Rs("T_templet").Value)) %>" /></td></tr>
<tr><td>模板目录</td><td><input type="text" name="T_files" value="<%= Server.HtmlEncode(Convert.ToString(Rs("T_files").Value)) %>" /> （Sitemb 下的文件夹名）</td></tr>
<tr><td>说明</td><td><input type="text" name="T_other" value="<%= Server.HtmlEncode(Convert.ToString(Rs("T_other").Value)) %>" /></td></tr>
<tr><td>会员级别</td><td><input type="text" name="T_unit" value="<%= Server.HtmlEncode(Convert.ToString(Rs("T_unit").Value)) %>" /></td></tr>
<tr><td>预览图片</td><td><input type="text" name="T_pic" value="<%= Server.HtmlEncode(Convert.ToString(Rs("T_pic").Value)) %>" /></td></tr>
<tr><td>首页模板</td><td><textarea name="T_info" rows="20" cols="100"><%= Server.HtmlEncode(Convert.ToString(GetTempletInfo())) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /> <a href="Member_templetlist.aspx">模板列表</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
