<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Article_Top_pic" %>
<html>
<body>
<table><tr>
<% Dim pics() As String = ("" & funadpic).Split("|"c), urls() As String = ("" & funadurl).Split("|"c), texts() As String = ("" & funadtext).Split("|"c)
For n As Integer = 0 To pics.Length - 2 %>
<td><a href="<%= urls(n) %>" target="_top"><img src="<%= pics(n) %>" alt="<%= Server.HtmlEncode(texts(n)) %>" width="120" border="0" /><br /><%= Server.HtmlEncode(texts(n)) %></a></td>
<% Next %>
</tr></table>
</body>
</html>
<% Page_Loaded() %>
