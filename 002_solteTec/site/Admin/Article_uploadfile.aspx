<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_uploadfile" %>
<html>
<head><title><%= C_name %>上传文件管理</title></head>
<body>
<p><%= C_name %> 上传目录：<%= UploadDir %>　共 <%= fileCount %> 个文件，<%= allSizeCount %> 字节，本页 <%= pageSizeCount %> 字节</p>
<% If theFolder IsNot Nothing Then %>
<form method="post" action="Article_uploadfile.aspx?channelid=<%= channelid %>&action=del">
<table border="1">
<tr><th></th><th>文件</th><th>名称</th><th>类型</th><th>大小</th><th>引用</th><th></th></tr>
<% For i As Integer = 0 To theFolder.Length - 1 %>
<tr>
<td><input type="checkbox" name="FileName" value="<%= Server.HtmlEncode(theFolder(i).Name) %>" /></td>
<td><% showFileImage(i) %></td>
<td><%= Server.HtmlEncode(theFolder(i).Name) %></td>
<td><%= GetFileTypeName(i) %></td>
<td><%= theFolder(i).Length %></td>
<td><%= If(isUsed(i), "已使用", "未使用") %></td>
<td><a href="Article_uploadfile.aspx?channelid=<%= channelid %>&action=del&FileName=<%= Server.UrlEncode(theFolder(i).Name) %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Next %>
</table>
<input type="submit" value="删除选中文件" />
</form>
<p><% For p As Integer = 1 To CInt(Math.Ceiling(fileCount / 20)) %><a href="Article_uploadfile.aspx?channelid=<%= channelid %>&page=<%= p %>"><%= p %></a> <% Next %></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
