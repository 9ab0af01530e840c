<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_photo" %>
<html>
<head><title>图片库</title></head>
<body>
<form name="photos" method="post" action="User_products_photo.aspx?send=TotallyDel">
<table border="1">
<tr><th></th><th>图片</th><th>文件</th><th>大小</th><th>使用</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td><td><img src="../upload/info/<%= Rs("P_Filename_small").Value %>" alt="" width="100" /></td>
<td><a href="../upload/info/<%= Rs("P_Filename").Value %>" target="_blank"><%= Rs("P_Filename").Value %></a></td><td><%= Rs("P_FileSize").Value %></td><td><% If "" & Rs("P_LikeTo").Value = "0" OrElse AppFun.IsNull(Rs("P_LikeTo").Value) Then %>未使用<% Else %>已使用<% End If %></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<input type="submit" value="删除选中的图片" />
</form>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_products_photo.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
