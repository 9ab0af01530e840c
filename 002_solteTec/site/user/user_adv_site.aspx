<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_adv_site" %>
<html>
<head><title>广告与推广</title></head>
<body>
<p><a href="user_adv_sendkeyword.aspx">购买关键字广告</a> <a href="user_adv_sendsort.aspx">购买分类广告</a> <a href="user_adv_sendinfo.aspx">推广商机</a> <a href="user_adv_sendproduct.aspx">推广产品</a> <a href="user_adv_sendcompany.aspx">推广企业</a> <a href="user_adv_list.aspx">我的广告</a></p>
<table border="1">
<tr><th>广告类型</th><th>广告位</th><th>积分</th><th>操作</th></tr>
<% Do While Not Rs.EOF %>
<tr><% If "" & Rs("S_typeid").Value = "" Then %><td></td><% Else : WriteClassName() : End If %><td><%= Server.HtmlEncode("" & Rs("S_sortname").Value) %></td><td><%= Rs("S_jifeng").Value %></td>
<td><a href="user_adv_sendphoto.aspx?sortid=<%= Rs("id").Value %>&amp;typeid=<%= Rs("S_typeid").Value %>">投放广告</a></td></tr>
<% Rs.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
