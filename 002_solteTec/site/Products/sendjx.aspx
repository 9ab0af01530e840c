<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Products_sendjx" %>
<html>
<head><title>发送询价</title></head>
<body>
<h3>询价：<%= Server.HtmlEncode("" & rs1("P_name").Value) %></h3>
<form method="post" action="sendjx_msg.aspx">
<input type="hidden" name="to" value="<%= Server.HtmlEncode("" & Rs("M_email").Value) %>" />
<input type="hidden" name="toname" value="<%= Server.HtmlEncode("" & Rs("M_name").Value) %>" />
<input type="hidden" name="title" value="<%= Server.HtmlEncode("" & rs1("P_name").Value) %>" />
<input type="hidden" name="id" value="<%= rs1("id").Value %>" />
<input type="hidden" name="puid" value="<%= Server.HtmlEncode("" & rs1("P_userid").Value) %>" />
<input type="hidden" name="M_userid" value="<%= Server.HtmlEncode("" & AppConst.CookieUserID) %>" />
<table>
<tr><td>收件人</td><td><%= Server.HtmlEncode("" & Rs("M_name").Value) %></td></tr>
<% If rs_date.EOF Then %>
<tr><td>您的姓名</td><td><input type="text" name="fromname" /></td></tr>
<tr><td>您的 E-mail</td><td><input type="text" name="from" /></td></tr>
<tr><td>电话</td><td><input type="text" name="M_tel" /></td></tr>
<tr><td>地址</td><td><input type="text" name="M_adder" /></td></tr>
<% Else %>
<tr><td>您的姓名</td><td><input type="text" name="fromname" value="<%= Server.HtmlEncode("" & rs_date("M_name").Value) %>" /></td></tr>
<tr><td>您的 E-mail</td><td><input type="text" name="from" value="<%= Server.HtmlEncode("" & rs_date("M_Email").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="M_tel" value="<%= Server.HtmlEncode("" & rs_date("M_Tel").Value) %>" /></td></tr>
<tr><td>地址</td><td><input type="text" name="M_adder" value="<%= Server.HtmlEncode("" & rs_date("M_Adder").Value) %>" /></td></tr>
<% End If %>
<tr><td>内容</td><td><textarea name="object" rows="6" cols="50"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发送" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
