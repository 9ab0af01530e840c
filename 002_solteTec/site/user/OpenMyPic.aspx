<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_OpenMyPic" %>
<% Dim big As String = "I_Pic", small As String = "I_smallPic"
If Not AppFun.IsNull(strnum) Then big = "I_pic" & strnum : small = "I_smallpic" & strnum %>
<html>
<head><title>我的图库</title></head>
<body>
<%= errmsg %>
<% If rs.EOF Then %><p>您的图库还没有图片！</p><% End If %>
<table border="1">
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><img src="../upload/info/<%= rs("P_Filename_small").Value %>" alt="" width="100" /></td><td><%= rs("P_Filename").Value %></td>
<td><a href="#" onclick="opener.document.getElementById('<%= big %>').value='<%= rs("P_Filename").Value %>';opener.document.getElementById('<%= small %>').value='<%= rs("P_Filename_small").Value %>';window.close();return false;">选择</a>
<a href="OpenMyPic.aspx?action=del&amp;id=<%= rs("id").Value %>&amp;strnum=<%= strnum %>">删除</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="OpenMyPic.aspx?page=<%= p %>&amp;strnum=<%= strnum %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
