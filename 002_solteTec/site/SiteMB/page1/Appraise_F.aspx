<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Appraise_F" %>
<html>
<head><title>发出的评价</title></head>
<body>
<p><a href="index.html">首页</a> | <a href="Appraise.aspx?userid=<%= Server.UrlEncode("" & userid) %>">收到的评价</a></p>
<table border="1">
<tr><th></th><th>好评</th><th>中评</th><th>差评</th></tr>
<tr><td>最近一个月</td><td><%= GetAppraise("1", -30) %></td><td><%= GetAppraise("2", -30) %></td><td><%= GetAppraise("3", -30) %></td></tr>
<tr><td>最近六个月</td><td><%= GetAppraise("1", -180) %></td><td><%= GetAppraise("2", -180) %></td><td><%= GetAppraise("3", -180) %></td></tr>
<tr><td>全部</td><td><%= GetAppraise("1") %></td><td><%= GetAppraise("2") %></td><td><%= GetAppraise("3") %></td></tr>
</table>
<table border="1">
<tr><th>评价</th><th>被评价人</th><th>内容</th><th>时间</th></tr>
<% Do While Not rsj.EOF %>
<tr><td><%= Choose(Math.Max(1, Math.Min(3, CInt(AppFun.IsNull(rsj("A_appraise").Value, 1)))), "好评", "中评", "差评") %></td><td><%= Server.HtmlEncode("" & rsj("A_userid").Value) %></td>
<td><%= Server.HtmlEncode("" & rsj("A_content").Value) %></td><td><%= rsj("A_time").Value %></td></tr>
<% rsj.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
