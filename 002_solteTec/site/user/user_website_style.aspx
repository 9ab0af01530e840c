<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_website_style" %>
<html>
<head><title>网站模板</title></head>
<body>
<p><a href="user_website_config.aspx">网站设置</a> <a href="user_website_style.aspx">网站模板</a> <a href="user_website_class.aspx">栏目名称</a> <a href="user_website_link.aspx">友情链接</a> <a href="user_honor_list.aspx">荣誉证书</a> <a href="User_company_html.aspx">生成网站</a></p>
<p>当前模板：<%= Server.HtmlEncode("" & rsc("C_mb").Value) %></p>
<form name="style" method="post" action="user_website_style.aspx">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="Strpower" value="<%= rsc("M_Habitus").Value %>" />
<table border="1">
<tr><th>选择</th><th>模板</th><th>目录</th><th>说明</th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><input type="radio" name="mb" value="<%= Server.HtmlEncode("" & rs("T_files").Value) %>"<% If "" & rs("T_files").Value = "" & rsc("C_mb").Value Then %> checked="checked"<% End If %> /></td>
<td><%= Server.HtmlEncode("" & rs("T_templet").Value) %><% If "" & rs("T_pic").Value <> "" Then %><br /><img src="<%= rs("T_pic").Value %>" alt="" /><% End If %></td><td><%= Server.HtmlEncode("" & rs("T_files").Value) %></td><td><%= Server.HtmlEncode("" & rs("T_other").Value) %></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p><input type="submit" value="使用此模板" /></p>
</form>
</body>
</html>
<% Page_Loaded() %>
