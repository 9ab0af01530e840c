<%@ Page Language="VB" %>
<html>
<head><title>E-mail 验证</title></head>
<body>
<p>您的帐号还没有通过 E-mail 验证，请登录您注册时填写的电子信箱，点击信中的“完成验证”链接进行确认。</p>
<p><a href="user_company_mail.aspx">修改 E-mail</a> | <a href="User_system_exit.aspx">退出</a></p>
</body>
</html>
