<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_Classlist" %>
<html>
<head><title>行业分类管理（一级）</title></head>
<body>
<p><a href="Admin_Classadd.aspx">添加一级分类</a></p>
<table border="1">
<tr><th>ID</th><th>名称</th><th>排序</th><th>列表模板</th><th></th><th>操作</th></tr>
<% Do While Not rssort.EOF %>
<tr>
<form method="post" action="Admin_Classaction.aspx?action=B_edit&id=<%= rssort("id").Value %>">
<td><%= rssort("id").Value %></td>
<td><input type="text" name="PBC_name" value="<%= Server.HtmlEncode(Convert.ToString(rssort("PBC_name").Value)) %>" /></td>
<td><input type="text" name="PBC_reorder" size="4" value="<%= rssort("PBC_reorder").Value %>" /></td>
<td><input type="text" name="PBC_templet" value="<%= Server.HtmlEncode(Convert.ToString(TempletPage.GetClassTemplet("list." & rssort("id").Value))) %>" /></td>
<td><input type="submit" value="修改" /></td>
<td><a href="Admin_smallClasslist.aspx?id=<%= rssort("id").Value %>">二级分类</a> | <a href="Admin_Classaction.aspx?action=B_del&id=<%= rssort("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</form>
</tr>
<% rssort.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
