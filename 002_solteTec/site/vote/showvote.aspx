<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Vote_showvote" %>
<html>
<head><title>投票结果</title></head>
<body>
<h3><%= Server.HtmlEncode("" & voteTitle) %></h3>
<table border="1">
<tr><th>选项</th><th>票数</th><th>比例</th></tr>
<% Do While Not rs.EOF
     Dim n As Integer = AppFun.IsNull(rs("count").Value, 0)
     Dim total As Integer = AppFun.IsNull(totalCount, 0) %>
<tr><td><%= Server.HtmlEncode("" & rs("vote").Value) %></td><td><%= n %></td><td><%= If(total > 0, Format(n * 100 / total, "0.0"), "0") %>%</td></tr>
<% rs.MoveNext() : Loop %>
</table>
<p>总票数：<%= AppFun.IsNull(totalCount, 0) %></p>
</body>
</html>
<% Page_Loaded() %>
