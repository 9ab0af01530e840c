<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_adv_list" %>
<html>
<head><title>我的广告</title></head>
<body>
<h3>图片广告</h3>
<table border="1">
<tr><th>广告位</th><th>图片</th><th>开始</th><th>结束</th><th>积分</th><th>操作</th></tr>
<% Do While Not photoRs.EOF %>
<tr><td><%= Server.HtmlEncode("" & photoRs("S_sortname").Value) %></td><td><%= Server.HtmlEncode("" & photoRs("A_pic").Value) %></td><td><%= photoRs("A_starttime").Value %></td><td><%= photoRs("A_endtime").Value %></td><td><%= photoRs("A_jifen").Value %></td>
<td><a href="user_adv_list.aspx?action=dell&amp;id=<%= photoRs("id").Value %>">删除</a></td></tr>
<% photoRs.MoveNext() : Loop %>
</table>
<h3>关键字广告</h3>
<table border="1">
<tr><th>关键字</th><th>频道</th><th>形式</th><th>积分</th><th>到期</th><th>审核</th><th>操作</th></tr>
<% Do While Not keyRs.EOF %>
<tr><td><%= Server.HtmlEncode("" & keyRs("keyword").Value) %></td><td><%= keyRs("menuid").Value %></td><td><%= keyRs("typeid").Value %></td><td><%= keyRs("jifeng").Value %></td><td><%= keyRs("datatimeD").Value %></td>
<td><% If "" & keyRs("unit").Value = "1" Then %>已审核<% Else %>未审核<% End If %></td>
<td><a href="user_adv_list.aspx?action=delll&amp;id=<%= keyRs("id").Value %>">删除</a></td></tr>
<% keyRs.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
