<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Aboutme" %>
<html>
<head><title>关于我们</title></head>
<body>
<h3>关于我们</h3>
<div><%= C_AboutMe %></div>
</body>
</html>
