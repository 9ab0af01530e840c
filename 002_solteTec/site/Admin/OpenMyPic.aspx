<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_OpenMyPic" %>
<html>
<head><title>会员图库</title>
<script type="text/javascript">
function pick(f, s) { if (window.opener && window.opener.document.getElementsByName('<%= Server.HtmlEncode(Convert.ToString(strnum)) %>').length) { window.opener.document.getElementsByName('<%= Server.HtmlEncode(Convert.ToString(strnum)) %>')[0].value = f; window.close(); } }
</script>
</head>
<body>
<p>会员 <%= Server.HtmlEncode(Convert.ToString(userid)) %> 的图库</p>
<%= errmsg %>
<% If Not rs.EOF Then %>
<p><%= AppFun.Pagination(rs, CInt(pageNum)) %></p>
<table border="1">
<tr><th>ID</th><th>图片</th><th>文件</th><th>大小</th><th>操作</th></tr>
<% For i As Integer = 1 To rs.PageSize
     If rs.EOF Then Exit For %>
<tr>
<td><%= rs("Id").Value %></td>
<td><img src="../upload/info/<%= Server.HtmlEncode(Convert.ToString(rs("P_Filename_small").Value)) %>" alt="" width="80" /></td>
<td><a href="#" onclick="pick('<%= HttpUtility.JavaScriptStringEncode(Convert.ToString(rs("P_Filename").Value)) %>');return false;"><%= Server.HtmlEncode(Convert.ToString(rs("P_Filename").Value)) %></a></td>
<td><%= rs("P_FileSize").Value %></td>
<td><a href="OpenMyPic.aspx?userid=<%= Server.UrlEncode(Convert.ToString(userid)) %>&strnum=<%= Server.UrlEncode(Convert.ToString(strnum)) %>&action=del&id=<%= rs("Id").Value %>" onclick="return confirm('删除该图片？');">删除</a></td>
</tr>
<% rs.MoveNext
   Next %>
</table>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
