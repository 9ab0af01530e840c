<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_main" %>
<html>
<head><title>个人求职中心</title></head>
<body>
<p>欢迎您，<%= Server.HtmlEncode(PersonId) %>！您的简历被浏览 <%= click %> 次，新站内信 <%= mailnum %> 封。</p>
<p><% If jobIsNull Then %><a href="register.aspx">填写求职简历</a><% Else %><a href="modify.aspx">我的简历</a><% End If %> |
<a href="mailbox.aspx">站内信箱</a> | <a href="favorite.aspx">我的职位库</a> | <a href="changepwd.aspx">修改密码</a> | <a href="exit.aspx">退出</a></p>
<form method="get" action="liebiao.aspx">职位搜索：<input type="text" name="key" /> <input type="submit" value="搜索" /></form>
<h3>最新招聘</h3>
<table border="1">
<tr><th>公司</th><th>职位</th><th>工作地点</th><th>发布日期</th></tr>
<% Do While Not rsw.EOF %>
<tr><td><%= Server.HtmlEncode("" & rsw("c_name").Value) %></td><td><a href="../job.aspx?uid=<%= Server.UrlEncode("" & rsw("uname").Value) %>&amp;id=<%= rsw("id").Value %>"><%= Server.HtmlEncode("" & rsw("job").Value) %></a></td>
<td><%= Server.HtmlEncode("" & rsw("gzdd").Value) %></td><td><%= rsw("idate").Value %></td></tr>
<% rsw.MoveNext() : Loop %>
</table>
</body>
</html>
<% Page_Loaded() %>
