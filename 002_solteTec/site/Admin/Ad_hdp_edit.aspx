<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Ad_hdp_edit" %>
<html>
<head><title>修改首页幻灯片</title></head>
<body>
<p><a href="Ad_hdp_add.aspx">幻灯片列表 / 添加</a></p>
<% If Rs.EOF Then %>
<p>请在幻灯片列表中选择要修改的一组。</p>
<% Else %>
<form method="post" action="Ad_hdp_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table>
<tr><th></th><th>图片地址</th><th>链接地址</th><th>文字说明</th></tr>
<% For n As Integer = 1 To 5 %>
<tr><td>0<%= n %></td>
<td><input type="text" name="picurl0<%= n %>" value="<%= Server.HtmlEncode(Convert.ToString(Rs("picurl0" & n).Value)) %>" /></td>
<td><input type="text" name="httpurl0<%= n %>" value="<%= Server.HtmlEncode(Convert.ToString(Rs("httpurl0" & n).Value)) %>" /></td>
<td><input type="text" name="shuomin0<%= n %>" value="<%= Server.HtmlEncode(Convert.ToString(Rs("shuomin0" & n).Value)) %>" /></td></tr>
<% Next %>
<tr><td>备注</td><td colspan="3"><input type="text" name="beizhu" value="<%= Server.HtmlEncode(Convert.ToString(Rs("beizhu").Value)) %>" /></td></tr>
<tr><td></td><td colspan="3"><input type="submit" value="修改" /></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
