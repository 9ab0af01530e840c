<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_Adv_list" %>
<html>
<head><title>广告管理</title></head>
<body>
<p><%= Server.HtmlEncode(Convert.ToString(typeidname)) %> —— <%= unitname %>：
<a href="Admin_Adv_list.aspx?typeid=<%= typeid %>&unit=0">未审核</a> | <a href="Admin_Adv_list.aspx?typeid=<%= typeid %>&unit=1">已审核</a> |
<a href="Admin_adv_add.aspx?typeid=<%= typeid %>">投放广告</a></p>
<table border="1">
<tr><th>ID</th><th>会员</th><th>广告类型</th><th>广告位</th><th>网站名称</th><th>链接</th><th>图片</th><th>开始</th><th>结束</th><th>状态</th><th>积分</th><th>折扣</th><th>操作</th></tr>
<% Do While Not mRs.EOF %>
<tr>
<td><%= mRs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(mRs("A_userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(GetAdTypeName())) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(GetAdSortName())) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(mRs("A_webname").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(mRs("A_website").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(mRs("A_pic").Value)) %></td>
<td><%= mRs("A_starttime").Value %></td>
<td><%= mRs("A_endtime").Value %></td>
<td><% WriteEndTime() %></td>
<td><%= mRs("A_jifen").Value %></td>
<td><%= mRs("A_rebate").Value %></td>
<td><a href="Admin_adv_edit.aspx?id=<%= mRs("id").Value %>&typeid=<%= typeid %>&unit=<%= unit %>">修改</a>
<% If unit = 0 Then %> | <a href="Admin_Adv_list.aspx?action=ok&id=<%= mRs("id").Value %>&typeid=<%= typeid %>&unit=<%= unit %>">审核</a><% End If %>
 | <a href="Admin_Adv_list.aspx?action=del&id=<%= mRs("id").Value %>&typeid=<%= typeid %>&unit=<%= unit %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% mRs.MoveNext : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
