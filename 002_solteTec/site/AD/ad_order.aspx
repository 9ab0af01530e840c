<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_ad_order" %>
<html>
<head><title>订购广告</title></head>
<body>
<h3>订购广告</h3>
<form method="post" action="ad_order.aspx?id=<%= strid %>">
<input type="hidden" name="Strsend" value="isok" />
<input type="hidden" name="lngid" value="<%= strid %>" />
<input type="hidden" name="ad" value="<%= strid %>" />
<table>
<tr><td>会员登录名</td><td><input type="text" name="userid" /></td></tr>
<tr><td>密码</td><td><input type="password" name="pwd" /></td></tr>
<tr><td>联系人</td><td><input type="text" name="name" /></td></tr>
<tr><td>性别</td><td><select name="sex"><option value="先生">先生</option><option value="女士">女士</option></select></td></tr>
<tr><td>公司名称</td><td><input type="text" name="company" /></td></tr>
<tr><td>电话</td><td><input type="text" name="tel1" size="4" />-<input type="text" name="tel2" size="4" />-<input type="text" name="tel3" /></td></tr>
<tr><td>手机</td><td><input type="text" name="mobile" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="email" /></td></tr>
<tr><td></td><td><input type="submit" value="提交订单" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
