<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Law" %>
<html>
<head><title>法律声明</title></head>
<body>
<h3>法律声明</h3>
<div><%= C_copyright %></div>
</body>
</html>
