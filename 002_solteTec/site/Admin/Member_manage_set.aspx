<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_manage_set" %>
<html>
<head><title>会员级别</title></head>
<body>
<% If rs.EOF Then %>
<p>该会员不存在</p>
<% Else %>
<form method="post" action="Member_manage_set.aspx?action=up">
<input type="hidden" name="id" value="<%= rs("id").Value %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode(Convert.ToString(Request("page"))) %>" />
<input type="hidden" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(Request("keyword"))) %>" />
<table border="1">
<tr><td>会员</td><td><%= Server.HtmlEncode(Convert.ToString(rs("M_Userid").Value)) %>（<%= Server.HtmlEncode(Convert.ToString(rs("M_Name").Value)) %>，<%= Server.HtmlEncode(Convert.ToString(rs("M_Email").Value)) %>）</td></tr>
<tr><td>级别</td><td><% For Each h As Integer In New Integer() {0, 3, 6, 11} %><input type="radio" name="M_Habitus" value="<%= h %>" <%= If(AppFun.IsNull(rs("M_Habitus").Value, 0) = h, "checked", "") %> /><%= If(h = 0, "未确认会员", AppFun.GetSeeNewsPurview(h)) %> <% Next %></td></tr>
</table>
<input type="submit" value="修改" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
