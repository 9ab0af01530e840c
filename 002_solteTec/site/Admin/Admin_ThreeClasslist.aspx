<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_ThreeClasslist" %>
<html>
<head><title>行业分类管理（三级）</title></head>
<body>
<p><a href="Admin_Classlist.aspx">一级分类</a> | <a href="Admin_ThreeClassadd.aspx?id=<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("id"))) %>">添加三级分类</a></p>
<table border="1">
<tr><th>ID</th><th>二级分类</th><th>名称</th><th>排序</th><th>列表模板</th><th>详细页模板</th><th></th><th>操作</th></tr>
<% Do While Not rssort.EOF %>
<tr>
<form method="post" action="Admin_Classaction.aspx?action=Three_edit&id=<%= rssort("id").Value %>&SmallClassID=<%= rssort("SmallClassID").Value %>">
<td><%= rssort("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rssort("PSC_name").Value)) %></td>
<td><input type="text" name="ClassName" value="<%= Server.HtmlEncode(Convert.ToString(rssort("ClassName").Value)) %>" /></td>
<td><input type="text" name="NumOrder" size="4" value="<%= rssort("NumOrder").Value %>" /></td>
<td><input type="text" name="three_templet" value="<%= Server.HtmlEncode(Convert.ToString(TempletPage.GetClassTemplet("three." & rssort("id").Value))) %>" /></td>
<td><input type="text" name="detail_templet" value="<%= Server.HtmlEncode(Convert.ToString(TempletPage.GetClassTemplet("detail." & rssort("id").Value))) %>" /></td>
<td><input type="submit" value="修改" /></td>
<td><a href="Admin_Classaction.aspx?action=Three_del&id=<%= rssort("id").Value %>&SmallClassID=<%= rssort("SmallClassID").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</form>
</tr>
<% rssort.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
