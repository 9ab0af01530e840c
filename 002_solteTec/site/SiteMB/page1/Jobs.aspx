<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Jobs" %>
<html>
<head><title>招聘信息</title></head>
<body>
<p><a href="index.html">首页</a></p>
<table border="1">
<tr><th>职位</th><th>工作地点</th><th>人数</th><th>发布日期</th></tr>
<% Do While Not rsj.EOF %>
<tr><td><a href="<%= AppConst.SiteUrl %>/jobs/job.aspx?uid=<%= Server.UrlEncode("" & rsj("uname").Value) %>&amp;id=<%= rsj("id").Value %>"><%= Server.HtmlEncode("" & rsj("job").Value) %></a></td>
<td><%= Server.HtmlEncode("" & rsj("gzdd").Value) %></td><td><%= rsj("zpnum").Value %></td><td><%= rsj("idate").Value %></td></tr>
<% rsj.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
