<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person" %>
<html>
<head><title>求职简历</title></head>
<body>
<p><a href="index.aspx">人才频道</a></p>
<% If Not rs.EOF Then %>
<h2><%= Server.HtmlEncode("" & rs("iname").Value) %> 的求职简历</h2>
<table border="1">
<tr><td>性别</td><td><%= Server.HtmlEncode("" & rs("sex").Value) %></td><td>出生日期</td><td><%= Server.HtmlEncode("" & rs("bday").Value) %></td></tr>
<tr><td>民族</td><td><%= Server.HtmlEncode("" & rs("mzhu").Value) %></td><td>婚姻</td><td><%= Server.HtmlEncode("" & rs("marry").Value) %></td></tr>
<tr><td>学历</td><td><%= Server.HtmlEncode("" & rs("edu").Value) %></td><td>毕业学校</td><td><%= Server.HtmlEncode("" & rs("school").Value) %></td></tr>
<tr><td>专业</td><td><%= Server.HtmlEncode("" & rs("zye").Value) %></td><td>职称</td><td><%= Server.HtmlEncode("" & rs("zcheng").Value) %></td></tr>
<tr><td>工作经历</td><td colspan="3"><%= rs("gzjl").Value %></td></tr>
<tr><td>外语</td><td><%= Server.HtmlEncode("" & rs("language").Value) %> <%= Server.HtmlEncode("" & rs("lanlevel").Value) %></td><td>计算机</td><td><%= Server.HtmlEncode("" & rs("computer").Value) %></td></tr>
<tr><td>求职意向</td><td><%= Server.HtmlEncode("" & rs("job").Value) %></td><td>工作地点</td><td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td></tr>
<tr><td>期望月薪</td><td><%= Server.HtmlEncode("" & rs("yuex").Value) %></td><td>浏览</td><td><%= rs("click").Value %></td></tr>
<tr><td>自我评价</td><td colspan="3"><%= rs("grzz").Value %></td></tr>
</table>
<p><a href="../user/user_person_AddFav.aspx?id=<%= rs("id").Value %>">加入我的人才库</a></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
