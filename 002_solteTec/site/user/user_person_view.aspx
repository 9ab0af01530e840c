<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_person_view" %>
<html>
<head><title>查看简历</title></head>
<body>
<table border="1">
<tr><td>姓名</td><td><%= Server.HtmlEncode("" & rs("iname").Value) %></td><td>性别</td><td><%= rs("sex").Value %></td></tr>
<tr><td>年龄</td><td><%= rs("nianling").Value %></td><td>婚姻</td><td><%= rs("marry").Value %></td></tr>
<tr><td>学历</td><td><%= rs("edu").Value %></td><td>毕业学校</td><td><%= Server.HtmlEncode("" & rs("school").Value) %></td></tr>
<tr><td>专业</td><td><%= Server.HtmlEncode("" & rs("zye").Value) %></td><td>工作经验</td><td><%= rs("workdate").Value %></td></tr>
<tr><td>求职意向</td><td><%= Server.HtmlEncode("" & rs("job").Value) %> <%= Server.HtmlEncode("" & rs("jobs").Value) %></td><td>工作地点</td><td><%= Server.HtmlEncode("" & rs("gzdd").Value) %></td></tr>
<tr><td>期望月薪</td><td><%= rs("yuex").Value %></td><td>外语</td><td><%= rs("language").Value %> <%= rs("lanlevel").Value %></td></tr>
<tr><td>电话</td><td><%= Server.HtmlEncode("" & rs("phone").Value) %></td><td>E-mail</td><td><%= Server.HtmlEncode("" & rs("email").Value) %></td></tr>
<tr><td>地址</td><td colspan="3"><%= Server.HtmlEncode("" & rs("address").Value) %></td></tr>
<tr><td>工作经历</td><td colspan="3"><%= Server.HtmlEncode("" & rs("gzjl").Value) %></td></tr>
<tr><td>个人专长</td><td colspan="3"><%= Server.HtmlEncode("" & rs("grzz").Value) %></td></tr>
<tr><td>浏览</td><td colspan="3"><%= rs("click").Value %></td></tr>
</table>
<p><a href="user_person_AddFav.aspx?id=<%= rs("id").Value %>">加入人才库</a></p>
<form name="sendmail" method="post" action="user_person_sendmail.aspx?id=<%= rs("id").Value %>">
<table>
<tr><td>标题</td><td><input type="text" name="title" value="面试通知" /></td></tr>
<tr><td>内容</td><td><textarea name="mailtext" rows="6" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发送面试通知" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
