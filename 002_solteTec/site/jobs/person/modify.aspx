<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_modify" %>
<html>
<head><title>我的简历</title></head>
<body>
<p><a href="main.aspx">个人求职中心</a></p>
<% If Not rs.EOF Then %>
<h2><%= Server.HtmlEncode("" & rs("iname").Value) %> 的求职简历</h2>
<table border="1">
<tr><td>性别</td><td><%= Server.HtmlEncode("" & rs("sex").Value) %></td><td>出生日期</td><td><%= Server.HtmlEncode("" & rs("bday").Value) %></td></tr>
<tr><td>学历</td><td><%= Server.HtmlEncode("" & rs("edu").Value) %></td><td>毕业学校</td><td><%= Server.HtmlEncode("" & rs("school").Value) %></td></tr>
<tr><td colspan="4"><a href="register.aspx?modify=true">修改个人资料</a></td></tr>
<tr><td>工作经历</td><td colspan="3"><%= rs("gzjl").Value %></td></tr>
<tr><td>外语</td><td><%= Server.HtmlEncode("" & rs("language").Value) %></td><td>计算机</td><td><%= Server.HtmlEncode("" & rs("computer").Value) %></td></tr>
<tr><td colspan="4"><a href="register2.aspx?modify=true">修改工作经历与技能</a></td></tr>
<tr><td>应聘岗位</td><td><%= Server.HtmlEncode("" & rs("job").Value) %></td><td>工作地点</td><td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td></tr>
<tr><td>期望月薪</td><td><%= Server.HtmlEncode("" & rs("yuex").Value) %></td><td>联系电话</td><td><%= Server.HtmlEncode("" & rs("phone").Value) %></td></tr>
<tr><td>E-mail</td><td><%= Server.HtmlEncode("" & rs("email").Value) %></td><td>地址</td><td><%= Server.HtmlEncode("" & rs("address").Value) %></td></tr>
<tr><td colspan="4"><a href="register3.aspx?modify=true">修改求职意向与联系方式</a></td></tr>
</table>
<p><a href="modify.aspx?del=true" onclick="return confirm('确定注销帐号吗？');">注销帐号</a></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
