<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_sendmail" %>
<html>
<head><title>选择收件会员</title></head>
<body>
<p><%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form method="post" action="Member_sendmail_ok.aspx">
<input type="hidden" name="groupid" value="<%= Server.HtmlEncode(Convert.ToString(groupid)) %>" />
<table border="1">
<tr><th></th><th>ID</th><th>会员</th><th>姓名</th><th>邮件</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("M_userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("M_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("M_Email").Value)) %></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="发送模板邮件" />
</form>
</body>
</html>
<% Page_Loaded() %>
