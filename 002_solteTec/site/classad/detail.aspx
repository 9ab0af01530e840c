<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.classad_detail" %>
<html>
<head><title>分类信息</title></head>
<body>
<%= GetListType() %>
<%= InfoTitle() %>
<% If Not rs.EOF Then %>
<%= InfoPicture() %>
<div><%= Server.HtmlEncode("" & rs("text").Value).Replace(vbLf, "<br />") %></div>
<table>
<tr><td>联系人</td><td><%= Server.HtmlEncode("" & rs("username").Value) %></td></tr>
<tr><td>电话</td><td><%= Server.HtmlEncode("" & rs("tel").Value) %></td></tr>
<tr><td>发布时间</td><td><%= rs("date").Value %></td></tr>
</table>
<%= InfoPeriod() %>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
