<%@ Page Language="VB" Inherits="solteTec.SMS_find" %>
<html>
<head><title>查找商友</title></head>
<body>
<form method="get" action="fresiult.aspx"><input type="hidden" name="find" value="1" /><input type="submit" value="查看在线商友" /></form>
<form method="get" action="fresiult.aspx">
<input type="hidden" name="find" value="2" />
登录名 <input type="text" name="M_userid" /> E-mail <input type="text" name="M_email" /> 公司名称 <input type="text" name="cname" />
<input type="submit" value="精确查找" />
</form>
<form method="get" action="fresiult.aspx">
<input type="hidden" name="find" value="3" />
会员类型 <input type="text" name="M_usertype" /> 性别 <input type="text" name="M_sex" /> 省份 <input type="text" name="prov" /> 城市 <input type="text" name="city" />
<input type="submit" value="条件查找在线商友" />
</form>
</body>
</html>
<% Page_Loaded() %>
