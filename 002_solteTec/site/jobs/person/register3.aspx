<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_register3" %>
<html>
<head><title>求职简历 第三步：求职意向与联系方式</title></head>
<body>
<p><a href="main.aspx">个人求职中心</a></p>
<form method="post" action="register3.aspx<% If modify Then %>?modify=true<% End If %>">
<table border="1">
<tr><td>联系人姓名</td><td><input type="text" name="cname" value="<%= Server.HtmlEncode("" & rs("cname").Value) %>" /></td></tr>
<tr><td>求职类型</td><td><input type="text" name="jobtype" value="<%= Server.HtmlEncode("" & rs("jobtype").Value) %>" /></td></tr>
<tr><td>应聘岗位</td><td><input type="text" name="job" value="<%= Server.HtmlEncode("" & rs("job").Value) %>" /></td></tr>
<tr><td>岗位说明</td><td><input type="text" name="jobs" value="<%= Server.HtmlEncode("" & rs("jobs").Value) %>" /></td></tr>
<tr><td>应聘岗位二</td><td><input type="text" name="job1" value="<%= Server.HtmlEncode("" & rs("job1").Value) %>" /></td></tr>
<tr><td>岗位说明二</td><td><input type="text" name="job1s" value="<%= Server.HtmlEncode("" & rs("job1s").Value) %>" /></td></tr>
<tr><td>应聘岗位三</td><td><input type="text" name="job2" value="<%= Server.HtmlEncode("" & rs("job2").Value) %>" /></td></tr>
<tr><td>岗位说明三</td><td><input type="text" name="job2s" value="<%= Server.HtmlEncode("" & rs("job2s").Value) %>" /></td></tr>
<tr><td>期望月薪</td><td><input type="text" name="yuex" value="<%= Server.HtmlEncode("" & rs("yuex").Value) %>" /></td></tr>
<tr><td>工作地点</td><td><input type="text" name="gzdd" value="<%= Server.HtmlEncode("" & rs("gzdd").Value) %>" /></td></tr>
<tr><td>工作地点二</td><td><input type="text" name="gzdd1" value="<%= Server.HtmlEncode("" & rs("gzdd1").Value) %>" /></td></tr>
<tr><td>工作地点三</td><td><input type="text" name="gzdd2" value="<%= Server.HtmlEncode("" & rs("gzdd2").Value) %>" /></td></tr>
<tr><td>工作地点四</td><td><input type="text" name="gzdd3" value="<%= Server.HtmlEncode("" & rs("gzdd3").Value) %>" /></td></tr>
<tr><td>工作地点五</td><td><input type="text" name="gzdd4" value="<%= Server.HtmlEncode("" & rs("gzdd4").Value) %>" /></td></tr>
<tr><td>工作地点六</td><td><input type="text" name="gzdd5" value="<%= Server.HtmlEncode("" & rs("gzdd5").Value) %>" /></td></tr>
<tr><td>到岗时间</td><td><input type="text" name="workdate" value="<%= Server.HtmlEncode("" & rs("workdate").Value) %>" /></td></tr>
<tr><td>家庭电话</td><td><input type="text" name="jtphone" value="<%= Server.HtmlEncode("" & rs("jtphone").Value) %>" /></td></tr>
<tr><td>联系电话</td><td><input type="text" name="phone" value="<%= Server.HtmlEncode("" & rs("phone").Value) %>" /></td></tr>
<tr><td>手机</td><td><input type="text" name="shouji" value="<%= Server.HtmlEncode("" & rs("shouji").Value) %>" /></td></tr>
<tr><td>传呼</td><td><input type="text" name="callnum" value="<%= Server.HtmlEncode("" & rs("callnum").Value) %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="email" value="<%= Server.HtmlEncode("" & rs("email").Value) %>" /></td></tr>
<tr><td>备用 E-mail</td><td><input type="text" name="emails" value="<%= Server.HtmlEncode("" & rs("emails").Value) %>" /></td></tr>
<tr><td>QQ</td><td><input type="text" name="oicq" value="<%= Server.HtmlEncode("" & rs("oicq").Value) %>" /></td></tr>
<tr><td>个人主页</td><td><input type="text" name="http" value="<%= Server.HtmlEncode("" & rs("http").Value) %>" /></td></tr>
<tr><td>通信地址</td><td><input type="text" name="address" value="<%= Server.HtmlEncode("" & rs("address").Value) %>" /></td></tr>
<tr><td>邮编</td><td><input type="text" name="posts" value="<%= Server.HtmlEncode("" & rs("posts").Value) %>" /></td></tr>
<tr><td>其他要求</td><td><textarea name="otheryq" cols="50" rows="3"><%= Server.HtmlEncode("" & rs("otheryq").Value) %></textarea></td></tr>
<tr><td>自我评价</td><td><textarea name="grzz" cols="50" rows="3"><%= Server.HtmlEncode("" & rs("grzz").Value) %></textarea></td></tr>
</table>
<input type="submit" value="完成" />
</form>
</body>
</html>
<% Page_Loaded() %>
