<%@ Page Language="VB" %>
<html>
<head><title>错误提示</title></head>
<body>
<h3>错误提示</h3>
<ul>
<% For Each s As String In ("" & Request.QueryString("err")).Split("|"c)
If s <> "" Then %><li><%= Server.HtmlEncode(s) %></li><% End If
Next %>
</ul>
<p><a href="javascript:history.back()">返回</a></p>
</body>
</html>
