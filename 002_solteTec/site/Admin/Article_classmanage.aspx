<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_classmanage" %>
<html>
<head><title><%= C_sortname %>栏目管理</title></head>
<body>
<p><a href="Article_bigclassadd.aspx?channelid=<%= channelid %>">添加栏目</a> | <a href="Article_Smallclassadd.aspx?channelid=<%= channelid %>">添加子栏目</a> | <a href="Article_Manage.aspx?channelid=<%= channelid %>"><%= C_sortname %>管理</a></p>
<table border="1">
<tr><th>ID</th><th>栏目</th><th>排序</th><th>操作</th></tr>
<% Do While Not rsBigClass.EOF %>
<tr>
<td><%= rsBigClass("ID").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rsBigClass("ClassName").Value)) %></td>
<td><form method="post" action="Article_classmanage.aspx?action=edit&channelid=<%= channelid %>&id=<%= rsBigClass("ID").Value %>"><input type="text" name="ordernum" size="4" value="<%= rsBigClass("ordernum").Value %>" /><input type="submit" value="排序" /></form></td>
<td><a href="Article_bigclassedit.aspx?channelid=<%= channelid %>&ID=<%= rsBigClass("ID").Value %>">修改</a>
 | <a href="Article_Smallclassadd.aspx?channelid=<%= channelid %>&Bigclassid=<%= rsBigClass("ID").Value %>">添加子栏目</a>
 | <a href="Article_action.aspx?action=B_del&channelid=<%= channelid %>&id=<%= rsBigClass("ID").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rsSmallClass = DBMS.ExecCommand("select * from " & tableName & "smlclass where Bigclassid=? order by ID", rsBigClass("ID").Value)
   Do While Not rsSmallClass.EOF %>
<tr>
<td><%= rsSmallClass("ID").Value %></td>
<td>|-- <%= Server.HtmlEncode(Convert.ToString(rsSmallClass("Smallname").Value)) %></td>
<td></td>
<td><a href="Article_Smallclassedit.aspx?channelid=<%= channelid %>&ID=<%= rsSmallClass("ID").Value %>">修改</a>
 | <a href="Article_action.aspx?action=S_del&channelid=<%= channelid %>&id=<%= rsSmallClass("ID").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rsSmallClass.MoveNext : Loop
   rsSmallClass.Close()
   rsBigClass.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
