<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_links" %>
<html>
<head><title>友情链接</title></head>
<body>
<h3>友情链接</h3>
<% Dim types = DBMS.Execute("select distinct L_type from Asean_friendlink where L_unit=1 order by L_type")
Do While Not types.EOF %>
<table><%= GetPicLinks(types("L_type").Value) %></table>
<%= GetTextLinks(types("L_type").Value) %>
<% types.MoveNext() : Loop : types.Close() %>
<p><a href="addlinks.aspx">申请友情链接</a></p>
</body>
</html>
<% Page_Loaded() %>
