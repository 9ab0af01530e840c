<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_userinfo" %>
<html>
<head><title>商友资料</title></head>
<body>
<% If rs.EOF Then %>
<p>该用户不存在。</p>
<% Else %>
<table border="1">
<tr><td>登录名</td><td><%= Server.HtmlEncode("" & rs("M_userid").Value) %>（<% If AppFun.IsTrue(rs("M_online").Value) Then %>在线<% Else %>离线<% End If %>）</td></tr>
<tr><td>姓名</td><td><%= Server.HtmlEncode("" & rs("M_name").Value) %> <%= Server.HtmlEncode("" & rs("M_sex").Value) %></td></tr>
<tr><td>签名</td><td><%= Server.HtmlEncode("" & rs("M_qm").Value) %></td></tr>
<tr><td>地区</td><td><%= Server.HtmlEncode("" & rs("M_Province").Value) %> <%= Server.HtmlEncode("" & rs("M_City").Value) %></td></tr>
<tr><td>公司</td><td><%= Server.HtmlEncode("" & rs("C_name").Value) %></td></tr>
<tr><td>公司网址</td><td><%= Server.HtmlEncode("" & rs("C_url").Value) %></td></tr>
<tr><td>电话</td><td><%= Server.HtmlEncode("" & rs("M_tel").Value) %></td></tr>
<tr><td>E-mail</td><td><%= Server.HtmlEncode("" & rs("M_email").Value) %></td></tr>
<tr><td>地址</td><td><%= Server.HtmlEncode("" & rs("M_Adder").Value) %> <%= Server.HtmlEncode("" & rs("M_zipcode").Value) %></td></tr>
</table>
<p><a href="addfriend.aspx?id=<%= Server.UrlEncode("" & rs("M_userid").Value) %>">加为好友</a> <a href="send.aspx?id=<%= Server.UrlEncode("" & rs("M_userid").Value) %>">洽谈</a></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
