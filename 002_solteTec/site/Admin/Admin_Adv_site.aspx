<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_Adv_site" %>
<html>
<head><title>广告位管理</title></head>
<body>
<p><a href="Admin_adv_siteadd.aspx">添加广告位</a></p>
<table border="1">
<tr><th>ID</th><th>广告位名称</th><th>广告类型</th><th>宽</th><th>高</th><th>显示个数</th><th>所需积分</th><th>操作</th></tr>
<% Do While Not Rs.EOF %>
<tr>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("S_sortname").Value)) %></td>
<td><a href="Admin_Adv_list.aspx?typeid=<%= Rs("t_id").Value %>&unit=0"><%= Server.HtmlEncode(Convert.ToString(Rs("T_ad_typename").Value)) %></a></td>
<td><%= Rs("S_w").Value %></td>
<td><%= Rs("S_h").Value %></td>
<td><%= Rs("S_num").Value %></td>
<td><%= Rs("S_jifeng").Value %></td>
<td><a href="Admin_adv_siteedit.aspx?id=<%= Rs("id").Value %>">修改</a> | <a href="Admin_Adv_sitydy.aspx?id=<%= Rs("id").Value %>">调用代码</a> | <a href="Admin_Adv_site.aspx?action=del&id=<%= Rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
