<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_adv_keywordedit" %>
<html>
<head><title>修改关键字广告</title></head>
<body>
<p><%= menuname %> <%= adsortname %></p>
<% If rs.EOF Then %>
<p>未找到该广告。</p>
<% Else %>
<form method="post" action="Admin_adv_keywordedit.aspx?menuid=<%= Server.HtmlEncode(Convert.ToString(menuid)) %>&typeid=<%= Server.HtmlEncode(Convert.ToString(typeid)) %>&id=<%= rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table>
<tr><td>关键字</td><td><input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(rs("keyword").Value)) %>" /></td></tr>
<tr><td>图片</td><td><input type="text" name="pic" value="<%= Server.HtmlEncode(Convert.ToString(rs("pic").Value)) %>" /></td></tr>
<tr><td>链接地址</td><td><input type="text" name="weburl" value="<%= Server.HtmlEncode(Convert.ToString(rs("weburl").Value)) %>" /></td></tr>
<tr><td>到期</td><td><%= rs("datatimeD").Value %>，改为从今天起 <input type="text" name="datatimed" size="4" /> 天（留空不变）</td></tr>
<tr><td></td><td><input type="submit" value="修改" /> <a href="Admin_adv_keyword.aspx?menuid=<%= Server.HtmlEncode(Convert.ToString(menuid)) %>&typeid=<%= Server.HtmlEncode(Convert.ToString(typeid)) %>">返回</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
