<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_case_edit" %>
<html>
<head><title>修改成功案例</title></head>
<body>
<% If Rs.EOF Then %>
<p>找不到该案例。</p>
<% Else %>
<form method="post" action="case_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table>
<tr><td>名称</td><td><input type="text" name="title" value="<%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %>" /></td></tr>
<tr><td>链接地址</td><td><input type="text" name="siteurl" value="<%= Server.HtmlEncode(Convert.ToString(Rs("siteurl").Value)) %>" /></td></tr>
<tr><td>图片</td><td><input type="text" name="upphoto" value="<%= Server.HtmlEncode(Convert.ToString(Rs("upphoto").Value)) %>" /></td></tr>
<tr><td>推荐</td><td><select name="unit"><option value="1">是</option><option value="0" <%= If(AppFun.IsTrue(Rs("unit").Value), "", "selected") %>>否</option></select>
 置顶 <select name="ontop"><option value="0">否</option><option value="1" <%= If(AppFun.IsTrue(Rs("ontop").Value), "selected", "") %>>是</option></select></td></tr>
<tr><td>说明</td><td><textarea name="Comment" rows="4" cols="60"><%= Server.HtmlEncode(Convert.ToString(Rs("Comment").Value)) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /> <a href="case_manger.aspx">返回</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
