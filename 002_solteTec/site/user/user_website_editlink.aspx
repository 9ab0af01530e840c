<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_website_editlink" %>
<html>
<head><title>修改友情链接</title></head>
<body>
<% If Not rse.EOF Then %>
<form name="link" method="post" action="user_website_editlink.aspx?id=<%= rse("id").Value %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="id" value="<%= rse("id").Value %>" />
<table>
<tr><td>网站名称</td><td><input type="text" name="L_title" value="<%= Server.HtmlEncode("" & rse("L_title").Value) %>" /></td></tr>
<tr><td>网址</td><td><input type="text" name="L_comment" value="<%= Server.HtmlEncode("" & rse("L_comment").Value) %>" /></td></tr>
<tr><td>链接类型</td><td><select name="L_type"><option value="0">文字链接</option><option value="1"<% If "" & rse("L_type").Value = "1" Then %> selected="selected"<% End If %>>图片链接</option></select></td></tr>
<tr><td>Logo 地址</td><td><input type="text" name="L_logo" value="<%= Server.HtmlEncode("" & rse("L_logo").Value) %>" /></td></tr>
<tr><td>显示</td><td><select name="L_unit"><option value="1">显示</option><option value="0"<% If "" & rse("L_unit").Value = "0" Then %> selected="selected"<% End If %>>隐藏</option></select></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
<% Else %>
<p>找不到该链接。</p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
