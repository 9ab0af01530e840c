<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_jobs" %>
<html>
<head><title>招聘职位</title></head>
<body>
<p><a href="index.aspx">人才频道</a></p>
<table border="1">
<tr><th>公司</th><th>职位</th><th>工作地点</th><th>人数</th><th>发布日期</th></tr>
<% Dim i As Integer = 0
Do While Not rsw.EOF And i < rsw.PageSize %>
<tr><td><%= Server.HtmlEncode("" & rsw("c_name").Value) %></td><td><a href="job.aspx?uid=<%= Server.UrlEncode("" & rsw("uname").Value) %>&amp;id=<%= rsw("id").Value %>"><%= Server.HtmlEncode("" & rsw("job").Value) %></a></td>
<td><%= Server.HtmlEncode("" & rsw("gzdd").Value) %></td><td><%= rsw("zpnum").Value %></td><td><%= rsw("idate").Value %></td></tr>
<% i += 1 : rsw.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rsw.PageCount %><a href="jobs.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
