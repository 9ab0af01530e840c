<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Ad_info_edit" %>
<html>
<head><title>修改推荐信息</title></head>
<body>
<% If Rs.EOF Then %>
<p>未找到该信息。<a href="Ad_info_tuijian.aspx">返回</a></p>
<% Else %>
<form method="post" action="Ad_info_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table>
<tr><td>标题</td><td><input type="text" name="i_title" value="<%= Server.HtmlEncode(Convert.ToString(Rs("i_title").Value)) %>" /></td></tr>
<tr><td>链接</td><td><input type="text" name="i_turl" value="<%= Server.HtmlEncode(Convert.ToString(Rs("i_turl").Value)) %>" /></td></tr>
<tr><td>推荐</td><td><select name="i_ontop"><option value="1">是</option><option value="0"<%= If(AppFun.IsTrue(Rs("i_ontop").Value), "", " selected") %>>否</option></select></td></tr>
<tr><td>颜色</td><td><input type="text" name="i_color" value="<%= Server.HtmlEncode(Convert.ToString(Rs("i_color").Value)) %>" /></td></tr>
<tr><td>说明</td><td><textarea name="i_comment" rows="3" cols="50"><%= Server.HtmlEncode(Convert.ToString(Rs("i_comment").Value)) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="修改" /> <a href="Ad_info_tuijian.aspx">返回</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
