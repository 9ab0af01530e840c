<%@ Page Language="VB" %>
<html>
<head><title>操作成功</title></head>
<body>
<p><%= Server.HtmlEncode(Convert.ToString(Request.QueryString("name"))) %></p>
<% If Not String.IsNullOrEmpty(Request.QueryString("Url")) Then %>
<p><a href="<%= Server.HtmlEncode(Request.QueryString("Url")) %>" target="_blank">查看</a></p>
<% End If %>
</body>
</html>
