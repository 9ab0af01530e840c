<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Member_send_email" %>
<html>
<head><title>发送邮件</title></head>
<body>
<p>按会员级别发送模板邮件：<a href="Member_sendmail.aspx?groupid=3">免费会员</a> | <a href="Member_sendmail.aspx?groupid=6"><%= AppFun.GetSeeNewsPurview(6) %></a> | <a href="Member_sendmail.aspx?groupid=11">金牌供应商</a> | <a href="Member_sendmail.aspx?groupid=0">未确认会员</a></p>
<form method="post" action="Member_send_email.aspx?action=sendmail">
<table border="1">
<tr><th colspan="2">邮件群发</th></tr>
<tr><td>收件人（逗号分隔）</td><td><textarea name="emailto" rows="3" cols="60"></textarea></td></tr>
<tr><td>标题</td><td><input type="text" name="title" size="60" value="<%= If(rs.EOF, "", Server.HtmlEncode(Convert.ToString(rs("T_emailtitle").Value))) %>" /></td></tr>
<tr><td>内容</td><td><textarea name="bodymail" rows="10" cols="60"><%= If(rs.EOF, "", Server.HtmlEncode(Convert.ToString(rs("T_email").Value))) %></textarea></td></tr>
</table>
<input type="submit" value="发送" />
<input type="submit" value="保存为邮件模板" onclick="this.form.action='Member_send_email.aspx?action=savemailbody';" />
</form>
<form method="post" action="Member_send_email.aspx">
<input type="hidden" name="strsend" value="isok" />
<table border="1">
<tr><th colspan="2">邮件服务器</th></tr>
<tr><td>SMTP服务器</td><td><input type="text" name="C_emailserver" value="<%= If(eRs.EOF, "", Server.HtmlEncode(Convert.ToString(eRs("C_emailserver").Value))) %>" /></td></tr>
<tr><td>帐号</td><td><input type="text" name="C_emailuser" value="<%= If(eRs.EOF, "", Server.HtmlEncode(Convert.ToString(eRs("C_emailuser").Value))) %>" /></td></tr>
<tr><td>密码</td><td><input type="text" name="C_emailpass" value="<%= If(eRs.EOF, "", Server.HtmlEncode(Convert.ToString(eRs("C_emailpass").Value))) %>" /></td></tr>
</table>
<input type="submit" value="保存" />
</form>
</body>
</html>
<% Page_Loaded() %>
