<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Appraise" %>
<html>
<head><title>客户评价</title></head>
<body>
<p><a href="index.html">首页</a> | <a href="Appraise_F.aspx?userid=<%= Server.UrlEncode("" & userid) %>">发出的评价</a> | <a href="Publish.aspx?userid=<%= Server.UrlEncode("" & userid) %>">发表评价</a></p>
<table border="1">
<tr><th></th><th>好评</th><th>中评</th><th>差评</th><th>好评率</th></tr>
<tr><td>最近一个月</td><td><%= Appr1m.Good %></td><td><%= Appr1m.General %></td><td><%= Appr1m.Bad %></td><td><%= Appr1m.GoodRate %></td></tr>
<tr><td>最近六个月</td><td><%= Appr6m.Good %></td><td><%= Appr6m.General %></td><td><%= Appr6m.Bad %></td><td><%= Appr6m.GoodRate %></td></tr>
<tr><td>全部</td><td><%= ApprAll.Good %></td><td><%= ApprAll.General %></td><td><%= ApprAll.Bad %></td><td><%= ApprAll.GoodRate %></td></tr>
</table>
<table border="1">
<tr><th>评价</th><th>评价人</th><th>内容</th><th>时间</th></tr>
<% Do While Not rsj.EOF %>
<tr><td><%= Choose(Math.Max(1, Math.Min(3, CInt(AppFun.IsNull(rsj("A_appraise").Value, 1)))), "好评", "中评", "差评") %></td><td><%= Server.HtmlEncode("" & rsj("A_man").Value) %></td>
<td><%= Server.HtmlEncode("" & rsj("A_content").Value) %></td><td><%= rsj("A_time").Value %></td></tr>
<% rsj.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
