<%@ Page Language="VB" %>
<html>
<head><title>E-mail 验证</title></head>
<body>
<p>您的帐号还没有通过 E-mail 验证，请登录您注册时填写的电子信箱，点击信中的“完成验证”链接进行确认。</p>
<p><a href="login.aspx">返回登录</a></p>
</body>
</html>
