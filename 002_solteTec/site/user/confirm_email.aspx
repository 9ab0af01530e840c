<%@ Page Language="VB" %>
<%
Dim uid As String = "" & Request.QueryString("L_n_user_id")
Dim n As Object = DBMS.ExecCommand("select count(1) from Asean_Member where M_Habitus=0 and M_userid=?", uid)(0).Value
If CInt(n) > 0 Then DBMS.ExecCommand("update Asean_Member set M_Habitus=3 where M_Habitus=0 and M_userid=?", uid)
DBMS.Close()
%>
<html>
<head><title>E-mail 验证</title></head>
<body>
<% If CInt(n) > 0 Then %>
<p>恭喜，<%= Server.HtmlEncode(uid) %> 的 E-mail 验证成功！</p>
<% Else %>
<p>没有需要验证的帐号，该帐号可能已经验证过了。</p>
<% End If %>
<p><a href="login.aspx">会员登录</a></p>
</body>
</html>
