<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Links_manger" %>
<html>
<head><title>友情链接管理</title></head>
<body>
<p><a href="Links_add.aspx">添加链接</a> —— 显示：
<a href="Links_manger.aspx">全部</a> | <a href="Links_manger.aspx?passed=1">已审</a> | <a href="Links_manger.aspx?passed=0">未审</a> |
<a href="Links_manger.aspx?linktype=1">LOGO</a> | <a href="Links_manger.aspx?linktype=0">文字</a>
（当前：<%= linkTypeName %> <%= PassedName %>）</p>
<p><%= AppFun.Pagination(rssort, CInt(AppFun.IsNull(Request("page"), 1))) %></p>
<form method="post" action="Links_set.aspx?action=delall">
<table border="1">
<tr><th></th><th>名称</th><th>网址</th><th>类别</th><th>形式</th><th>LOGO</th><th>审核</th><th>排序</th><th>操作</th></tr>
<% For i As Integer = 1 To rssort.PageSize
     If rssort.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= rssort("id").Value %>" /></td>
<td><%= Server.HtmlEncode(Convert.ToString(rssort("L_Name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rssort("L_Url").Value)) %></td>
<td><%= GetLinkTypeName(AppFun.IsNull(rssort("L_type").Value, 0)) %></td>
<td><%= If(AppFun.IsTrue(rssort("L_tw").Value), "LOGO", "文字") %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rssort("L_pic").Value)) %></td>
<td><%= If(AppFun.IsTrue(rssort("L_unit").Value), "已审", "未审") %></td>
<td><%= rssort("L_order").Value %></td>
<td><a href="Links_edit.aspx?id=<%= rssort("id").Value %>">修改</a> | <a href="Links_set.aspx?action=Link_del&id=<%= rssort("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rssort.MoveNext
   Next %>
</table>
<input type="submit" value="删除选中的链接" onclick="return confirm('确定删除？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
