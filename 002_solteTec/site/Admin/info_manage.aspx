<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Info_manage" %>
<html>
<head><title>供求信息管理</title></head>
<body>
<p><a href="info_manage.aspx">全部</a> | <a href="info_manage.aspx?I_unit=0">未审核</a> | <a href="info_manage.aspx?I_unit=1">已审核</a> | <a href="info_manage.aspx?I_unit=2">推荐</a> | <a href="info_manage.aspx?I_unit=3">热门</a> | <a href="info_manage.aspx?I_paixu=1">排序信息</a> | <a href="info_manage.aspx?last=1">过期信息</a></p>
<form method="get" action="info_manage.aspx">
关键字 <input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(keyword)) %>" />
类型 <select name="I_type"><option value="">全部</option><% For t As Integer = 1 To 6 %><option value="<%= t %>" <%= If(Convert.ToString(I_type) = t.ToString(), "selected", "") %>><%= AppFun.GetInfoTypeName(t) %></option><% Next %></select>
<input type="submit" value="搜索" />
</form>
<p><%= AppFun.Pagination(Rs) %></p>
<form name="list" method="post" action="info_manage.aspx?send=delall">
<input type="hidden" name="I_type" value="<%= Server.HtmlEncode(Convert.ToString(I_type)) %>" />
<input type="hidden" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(keyword)) %>" />
<input type="hidden" name="page" value="<%= Rs.CurrentPage %>" />
<input type="hidden" name="M_user" value="" />
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>类型</th><th>分类</th><th>会员</th><th>状态</th><th>排序</th><th>到期</th><th>操作</th></tr>
<% Do While Not Rs.EOF
     Dim u = AppFun.IsNull(Rs("I_unit").Value, 0) %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("I_title").Value)) %></td>
<td><%= AppFun.GetInfoTypeName(AppFun.IsNull(Rs("I_type").Value, 0)) %></td>
<td><% Dim b = GetClassName(AppFun.IsNull(Rs("I_bigclassid").Value, 0), 0) : Dim s = GetClassName(AppFun.IsNull(Rs("I_smallclassid").Value, 0), 1) %><%= If(b.EOF, "", Server.HtmlEncode(Convert.ToString(b(0).Value))) %> / <%= If(s.EOF, "", Server.HtmlEncode(Convert.ToString(s(0).Value))) %><% b.Close() : s.Close() %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("I_userid").Value)) %></td>
<td><%= If(u = 0, "未审核", If(u = 2, "推荐", If(u = 3, "热门", "已审核"))) %></td>
<td><%= Rs("I_paixu").Value %></td>
<td><%= Rs("I_JzTime").Value %></td>
<td><% If u = 0 Then %><a href="Info_manage_update.aspx?action=shenghe&id=<%= Rs("id").Value %>">审核</a><% Else %><a href="Info_manage_update.aspx?action=cshenghe&id=<%= Rs("id").Value %>">取消审核</a><% End If %>
 | <% If u = 2 Then %><a href="Info_manage_update.aspx?action=ctuijian&id=<%= Rs("id").Value %>">取消推荐</a><% Else %><a href="Info_manage_update.aspx?action=tuijian&id=<%= Rs("id").Value %>">推荐</a><% End If %>
 | <% If u = 3 Then %><a href="Info_manage_update.aspx?action=chot&id=<%= Rs("id").Value %>">取消热门</a><% Else %><a href="Info_manage_update.aspx?action=hot&id=<%= Rs("id").Value %>">热门</a><% End If %>
 | <% If AppFun.IsNull(Rs("I_paixu").Value, 0) = 0 Then %><a href="Info_manage_update.aspx?action=paixu&id=<%= Rs("id").Value %>">置顶</a><% Else %><a href="Info_manage_update.aspx?action=cancel&id=<%= Rs("id").Value %>">取消置顶</a><% End If %>
 | <a href="Info_manage_paixu.set.aspx?id=<%= Rs("id").Value %>&page=<%= Rs.CurrentPage %>&I_unit=<%= Server.UrlEncode(Convert.ToString(I_unit)) %>">排序</a>
 | <a href="Info_manage_edit.aspx?id=<%= Rs("id").Value %>">修改</a></td>
</tr>
<% Rs.MoveNext : Loop %>
</table>
<input type="submit" value="删除" onclick="return confirm('确定删除所选信息？');" />
<input type="submit" value="审核" onclick="this.form.action='info_manage.aspx?send=shenheall';" />
<input type="submit" value="取消审核" onclick="this.form.action='info_manage.aspx?send=cshenheall';" />
<input type="submit" value="推荐" onclick="this.form.action='info_manage.aspx?send=tuijianall';" />
<input type="submit" value="热门" onclick="this.form.action='info_manage.aspx?send=hotall';" />
</form>
</body>
</html>
<% Page_Loaded() %>
