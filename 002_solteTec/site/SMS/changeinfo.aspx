<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_changeinfo" %>
<html>
<head><title>我的资料</title></head>
<body>
<form method="post" action="chgsave.aspx">
<table border="1">
<tr><td>登录名</td><td><%= Server.HtmlEncode("" & rs("M_userid").Value) %></td></tr>
<tr><td>旧密码</td><td><input type="password" name="oldpwd" />（修改密码时填写）</td></tr>
<tr><td>新密码</td><td><input type="password" name="pwd" /></td></tr>
<tr><td>姓名</td><td><input type="text" name="M_name" value="<%= Server.HtmlEncode("" & rs("M_name").Value) %>" /></td></tr>
<tr><td>签名</td><td><input type="text" name="M_qm" value="<%= Server.HtmlEncode("" & rs("M_qm").Value) %>" /></td></tr>
<tr><td>性别</td><td><input type="text" name="M_sex" value="<%= Server.HtmlEncode("" & rs("M_sex").Value) %>" /></td></tr>
<tr><td>年龄</td><td><input type="text" name="M_old" value="<%= Server.HtmlEncode("" & rs("M_old").Value) %>" /></td></tr>
<tr><td>星座</td><td><input type="text" name="M_star" value="<%= Server.HtmlEncode("" & rs("M_star").Value) %>" /></td></tr>
<tr><td>省份</td><td><input type="text" name="M_Province" value="<%= Server.HtmlEncode("" & rs("M_Province").Value) %>" /></td></tr>
<tr><td>城市</td><td><input type="text" name="M_city" value="<%= Server.HtmlEncode("" & rs("M_city").Value) %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="M_email" value="<%= Server.HtmlEncode("" & rs("M_email").Value) %>" /></td></tr>
<tr><td>邮编</td><td><input type="text" name="M_zipcode" value="<%= Server.HtmlEncode("" & rs("M_zipcode").Value) %>" /></td></tr>
<tr><td>地址</td><td><input type="text" name="M_adder" value="<%= Server.HtmlEncode("" & rs("M_adder").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="M_tel" value="<%= Server.HtmlEncode("" & rs("M_tel").Value) %>" /></td></tr>
<tr><td>公司</td><td><input type="text" name="C_name" value="<%= Server.HtmlEncode("" & rs("C_name").Value) %>" /></td></tr>
<tr><td>公司网址</td><td><input type="text" name="C_url" value="<%= Server.HtmlEncode("" & rs("C_url").Value) %>" /></td></tr>
<tr><td>招聘</td><td><input type="text" name="C_jobs" value="<%= Server.HtmlEncode("" & rs("C_jobs").Value) %>" /></td></tr>
</table>
<input type="submit" value="保存" />
</form>
</body>
</html>
<% Page_Loaded() %>
