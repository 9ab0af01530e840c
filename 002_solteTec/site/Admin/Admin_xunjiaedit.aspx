<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_xunjiaedit" %>
<html>
<head><title>查看询价</title></head>
<body>
<% If Rs.EOF Then %>
<p>未找到该询价。</p>
<% Else %>
<table border="1">
<tr><td>标题</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %></td></tr>
<tr><td>询价人</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("Formname").Value)) %> <%= Server.HtmlEncode(Convert.ToString(Rs("M_userid").Value)) %></td></tr>
<tr><td>询价人邮箱</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("Formemail").Value)) %></td></tr>
<tr><td>电话</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("Tel").Value)) %></td></tr>
<tr><td>地址</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("Address").Value)) %></td></tr>
<tr><td>收件会员</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("userid").Value)) %> <%= Server.HtmlEncode(Convert.ToString(Rs("toemail").Value)) %></td></tr>
<tr><td>信息 ID</td><td><%= Rs("I_id").Value %>（类型 <%= Rs("S_type").Value %>）</td></tr>
<tr><td>内容</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("content").Value)) %></td></tr>
<tr><td>时间</td><td><%= Rs("s_date").Value %></td></tr>
</table>
<% End If %>
<p><a href="Admin_xunjialist.aspx">返回</a></p>
</body>
</html>
<% Page_Loaded() %>
