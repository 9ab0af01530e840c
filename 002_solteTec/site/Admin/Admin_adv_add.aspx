<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_adv_add" %>
<html>
<head><title>投放广告</title></head>
<body>
<form method="post" action="Admin_adv_add.aspx?action=add">
<table>
<tr><td>会员名</td><td><input type="text" name="A_userid" /></td></tr>
<tr><td>广告类型</td><td><select name="typeid"><%= Convert.ToString(AppFun.GetAdTypeOptions()).Replace("value=""" & Request("typeid") & """", "value=""" & Request("typeid") & """ selected") %></select></td></tr>
<tr><td>广告位</td><td><select name="sortid"><%= AppFun.GetAdClassOptions() %></select></td></tr>
<tr><td>积分（每30天）</td><td><input type="text" name="A_jifen" value="0" /></td></tr>
<tr><td>折扣</td><td><input type="text" name="A_rebate" value="1" /></td></tr>
<tr><td>开始日期</td><td><input type="text" name="A_starttime" value="<%= Date.Today.ToString("yyyy-MM-dd") %>" /></td></tr>
<tr><td>结束日期</td><td><input type="text" name="A_endtime" value="<%= Date.Today.AddDays(30).ToString("yyyy-MM-dd") %>" /></td></tr>
<tr><td>图片（AD/Systemad/ 下的文件名）</td><td><input type="text" name="A_pic" /></td></tr>
<tr><td>网站名称</td><td><input type="text" name="A_webname" /></td></tr>
<tr><td>链接地址</td><td><input type="text" name="A_website" value="http://" /></td></tr>
<tr><td>说明</td><td><textarea name="A_explain" rows="3" cols="50"></textarea></td></tr>
<tr><td>状态</td><td><select name="A_unit"><option value="0">未审核</option><option value="1">已审核</option></select></td></tr>
<tr><td></td><td><input type="submit" value="投放" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
