<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_smallClasslist" %>
<html>
<head><title>行业分类管理（二级）</title></head>
<body>
<p><a href="Admin_Classlist.aspx">一级分类</a> | <a href="Admin_smallClassadd.aspx?id=<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("id"))) %>">添加二级分类</a></p>
<table border="1">
<tr><th>ID</th><th>一级分类</th><th>名称</th><th>排序</th><th>列表模板</th><th></th><th>操作</th></tr>
<% Do While Not rssort.EOF %>
<tr>
<form method="post" action="Admin_Classaction.aspx?action=S_edit&id=<%= rssort("id").Value %>&PSC_bigid=<%= rssort("PSC_bigid").Value %>">
<td><%= rssort("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rssort("PBC_name").Value)) %></td>
<td><input type="text" name="PSC_name" value="<%= Server.HtmlEncode(Convert.ToString(rssort("PSC_name").Value)) %>" /></td>
<td><input type="text" name="PSC_reorder" size="4" value="<%= rssort("PSC_reorder").Value %>" /></td>
<td><input type="text" name="PSC_templet" value="<%= Server.HtmlEncode(Convert.ToString(TempletPage.GetClassTemplet("sort." & rssort("id").Value))) %>" /></td>
<td><input type="submit" value="修改" /></td>
<td><a href="Admin_ThreeClasslist.aspx?id=<%= rssort("id").Value %>">三级分类</a> | <a href="Admin_Classaction.aspx?action=S_del&id=<%= rssort("id").Value %>&PSC_bigid=<%= rssort("PSC_bigid").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</form>
</tr>
<% rssort.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
