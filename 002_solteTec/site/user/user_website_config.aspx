<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_website_config" %>
<html>
<head><title>网站设置</title></head>
<body>
<p><a href="user_website_config.aspx">网站设置</a> <a href="user_website_style.aspx">网站模板</a> <a href="user_website_class.aspx">栏目名称</a> <a href="user_website_link.aspx">友情链接</a> <a href="user_honor_list.aspx">荣誉证书</a> <a href="User_company_html.aspx">生成网站</a></p>
<form name="config" method="post" action="user_website_config.aspx">
<input type="hidden" name="send" value="isok" />
<table>
<tr><td>网站标题</td><td><input type="text" name="C_webtitle" value="<%= Server.HtmlEncode("" & rsc("C_webtitle").Value) %>" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="C_webkeyword" value="<%= Server.HtmlEncode("" & rsc("C_webkeyword").Value) %>" /></td></tr>
<tr><td>网站描述</td><td><textarea name="C_webdescription" rows="4" cols="60"><%= Server.HtmlEncode("" & rsc("C_webdescription").Value) %></textarea></td></tr>
<tr><td>背景音乐</td><td><input type="text" name="SMT_midi" value="<%= Server.HtmlEncode("" & rsc("SMT_midi").Value) %>" /></td></tr>
<tr><td>风格颜色</td><td><input type="text" name="SMT_color" value="<%= Server.HtmlEncode("" & rsc("SMT_color").Value) %>" /></td></tr>
<tr><td>版权信息</td><td><textarea name="C_fm" rows="4" cols="60"><%= Server.HtmlEncode("" & rsc("C_fm").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
