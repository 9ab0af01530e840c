<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_list" %>
<html>
<head><title>管理产品</title></head>
<body>
<p>已发布 <%= Rs.RecordCount %> 个产品。<a href="User_products_edit.aspx">发布产品</a> | <a href="User_products_Class.aspx">产品系列</a> | <a href="User_products_price.aspx">网上商店产品</a></p>
<table border="1">
<tr><th>产品名称</th><th>系列</th><th>价格</th><th>类别</th><th>状态</th><th>加密</th><th>推荐</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize
InitProductInfo() %>
<tr><td><a href="User_products_edit.aspx?Id=<%= Rs("id").Value %>&amp;page=<%= Request("page") %>"><%= Rs("P_Name").Value %></a></td>
<td><%= Rs("MC_Name").Value %></td><td><%= Rs("P_price").Value %> <%= Rs("P_danwei").Value %></td><td><%= P_typeAlt %></td><td><%= HibitAlt %></td>
<td><% If "" & Rs("p_safe").Value = "1" Then %>加密<% End If %></td><td><% If "" & Rs("P_mb_tj").Value = "1" Then %>已推荐<% Else %><a href="User_products_action.aspx?Action=6&amp;Id=<%= Rs("id").Value %>&amp;page=<%= Request("page") %>">推荐</a><% End If %></td>
<td><a href="User_products_edit.aspx?Id=<%= Rs("id").Value %>&amp;page=<%= Request("page") %>">修改</a>
<a href="User_products_action.aspx?Action=1&amp;Id=<%= Rs("id").Value %>&amp;page=<%= Request("page") %>">上架</a>
<a href="User_products_action.aspx?Action=2&amp;Id=<%= Rs("id").Value %>&amp;page=<%= Request("page") %>">下架</a>
<a href="User_products_action.aspx?Action=3&amp;Id=<%= Rs("id").Value %>&amp;page=<%= Request("page") %>">删除</a>
<a href="Info_P_Add.aspx?Id=<%= Rs("id").Value %>">发布为商机</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_products_list.aspx?page=<%= p %>&amp;C=<%= Request("C") %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
