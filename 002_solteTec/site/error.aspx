<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec._error" %>
<html>
<head><title>错误提示</title></head>
<body>
<h3>错误提示</h3>
<ul><%= strError %></ul>
<p><a href="<%= homePage %>">返回</a></p>
</body>
</html>
