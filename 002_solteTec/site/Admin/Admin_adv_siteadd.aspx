<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_adv_siteadd" %>
<html>
<head><title>添加广告位</title></head>
<body>
<form method="post" action="Admin_adv_siteadd.aspx?action=add">
<table>
<tr><td>广告类型</td><td><select name="typeid"><%= AppFun.GetAdTypeOptions() %></select></td></tr>
<tr><td>广告位名称</td><td><input type="text" name="S_sortname" /></td></tr>
<tr><td>所需积分（每30天）</td><td><input type="text" name="S_jifeng" value="0" /></td></tr>
<tr><td>折扣</td><td><input type="text" name="S_rebate" value="1" /></td></tr>
<tr><td>宽度</td><td><input type="text" name="S_w" /></td></tr>
<tr><td>高度</td><td><input type="text" name="S_H" /></td></tr>
<tr><td>列表显示个数</td><td><input type="text" name="S_num" value="1" /></td></tr>
<tr><td>说明</td><td><textarea name="S_remark" rows="3" cols="50"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /> <a href="Admin_Adv_site.aspx">返回</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
