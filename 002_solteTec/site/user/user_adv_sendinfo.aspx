<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_adv_sendinfo" %>
<html>
<head><title>推广商机</title></head>
<body>
<form name="adv" method="post" action="user_adv_sendinfo.aspx?action=add">
<table>
<tr><td>商机</td><td><select name="infoid"><% WriteInfoOptions() %></select></td></tr>
<tr><td>推广方式</td><td><select name="I_unit"><option value="2">推荐商机（<%= Jrs("info_tj").Value %> 积分）</option><option value="3">热门商机（<%= Jrs("info_hot").Value %> 积分）</option></select></td></tr>
<tr><td>到期时间</td><td><input type="text" name="I_dqtime" value="<%= Date.Today.AddMonths(1).ToString("yyyy-MM-dd") %>" /></td></tr>
<tr><td></td><td><input type="submit" value="提交" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
