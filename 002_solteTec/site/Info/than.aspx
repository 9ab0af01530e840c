<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Info_than" %>
<html>
<head><title>商机对比</title></head>
<body>
<h3>商机对比</h3>
<table border="1">
<tr><th>标题</th><th>公司</th><th>经营模式</th><th>注册资金</th><th>员工人数</th><th>成立时间</th><th>价格</th><th>发布时间</th></tr>
<% Do While Not rslist.EOF %>
<tr><td><a href="<%= AppFun.GetDetailUrl(rslist("id").Value, Nothing, Nothing, True) %>"><%= Server.HtmlEncode("" & rslist("I_title").Value) %></a></td>
<td><%= AppFun.GetCompanyHyperlink(CInt(rslist("M_Habitus").Value), CInt(rslist("C_id").Value), "" & rslist("M_userid").Value, "" & rslist("C_name").Value) %></td>
<td><%= Server.HtmlEncode("" & rslist("C_Mode").Value) %></td>
<td><%= Server.HtmlEncode("" & rslist("C_RegFund").Value) %></td>
<td><%= Server.HtmlEncode("" & rslist("C_PeopleCount").Value) %></td>
<td><%= Server.HtmlEncode("" & rslist("C_CreateTime").Value) %></td>
<td><%= Server.HtmlEncode("" & rslist("I_price").Value) %></td>
<td><%= rslist("I_fbtime").Value %></td></tr>
<% rslist.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
