<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_question_edit" %>
<html>
<head><title>修改提问</title></head>
<body>
<% If Not mRs.EOF Then %>
<form name="question" method="post" action="user_question_edit.aspx?id=<%= mRs("id").Value %>">
<input type="hidden" name="addnotepad" value="ok" />
<input type="hidden" name="strid" value="<%= mRs("id").Value %>" />
<table>
<tr><td>标题</td><td><input type="text" name="title" value="<%= Server.HtmlEncode("" & mRs("title").Value) %>" /></td></tr>
<tr><td>姓名</td><td><input type="text" name="name" value="<%= Server.HtmlEncode("" & mRs("name").Value) %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="sender_email" value="<%= Server.HtmlEncode("" & mRs("sender_email").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="tel" value="<%= Server.HtmlEncode("" & mRs("tel").Value) %>" /></td></tr>
<tr><td>问题</td><td><textarea name="comment" rows="6" cols="60"><%= Server.HtmlEncode("" & mRs("comment").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
<% Else %>
<p>找不到该问题。</p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
