<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_job" %>
<html>
<head><title>招聘职位</title></head>
<body>
<p><a href="index.aspx">人才频道</a></p>
<h2><%= Server.HtmlEncode("" & rs("job").Value) %></h2>
<table border="1">
<tr><td>招聘单位</td><td><a href="<%= AppFun.GetCompanyUrl(rs("coid").Value, rs("uname").Value) %>"><%= Server.HtmlEncode("" & rs("c_name").Value) %></a></td></tr>
<tr><td>工作地点</td><td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td></tr>
<tr><td>职位类别</td><td><%= Server.HtmlEncode("" & rs("jobtypes").Value) %></td></tr>
<tr><td>招聘人数</td><td><%= rs("zpnum").Value %></td></tr>
<tr><td>性别</td><td><%= Server.HtmlEncode("" & rs("sexs").Value) %></td></tr>
<tr><td>年龄</td><td><%= Server.HtmlEncode("" & rs("nianlings").Value) %></td></tr>
<tr><td>学历</td><td><%= Server.HtmlEncode("" & rs("edus").Value) %></td></tr>
<tr><td>待遇</td><td><%= Server.HtmlEncode("" & rs("moneys").Value) %></td></tr>
<tr><td>有效期</td><td><%= Server.HtmlEncode("" & rs("youxiaos").Value) %></td></tr>
<tr><td>职位要求</td><td><%= rs("zptext").Value %></td></tr>
<tr><td>联系电话</td><td><%= Server.HtmlEncode("" & rs("M_Tel").Value) %></td></tr>
<tr><td>E-mail</td><td><%= Server.HtmlEncode("" & rs("M_email").Value) %></td></tr>
<tr><td>浏览</td><td><%= rs("click").Value %> 次，发布于 <%= rs("idate").Value %></td></tr>
</table>
<p><a href="person/addfavorite.aspx?id=<%= rs("id").Value %>">加入我的职位库</a></p>
<form method="post" action="person/sendmail.aspx?id=<%= rs("id").Value %>">
<p>标题 <input name="title" /></p>
<p><textarea name="mailtext"></textarea></p>
<input type="submit" value="发送求职信" />
</form>
</body>
</html>
<% Page_Loaded() %>
