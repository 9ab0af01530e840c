<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_adv_edit" %>
<html>
<head><title>修改广告</title></head>
<body>
<% If eRs.EOF Then %>
<p>未找到该广告。</p>
<% Else %>
<form method="post" action="Admin_adv_edit.aspx?action=add&id=<%= eRs("id").Value %>&unit=<%= Server.HtmlEncode(Convert.ToString(Request("unit"))) %>">
<table>
<tr><td>会员名</td><td><input type="text" name="A_userid" value="<%= Server.HtmlEncode(Convert.ToString(eRs("A_userid").Value)) %>" /></td></tr>
<tr><td>广告类型</td><td><select name="typeid"><%= Convert.ToString(AppFun.GetAdTypeOptions()).Replace("value=""" & eRs("A_typeid").Value & """", "value=""" & eRs("A_typeid").Value & """ selected") %></select></td></tr>
<tr><td>广告位</td><td><select name="sortid"><%= Convert.ToString(AppFun.GetAdClassOptions()).Replace("value=""" & eRs("A_sortid").Value & """", "value=""" & eRs("A_sortid").Value & """ selected") %></select></td></tr>
<tr><td>积分（每30天）</td><td><input type="text" name="A_jifen" value="<%= eRs("A_jifen").Value %>" /></td></tr>
<tr><td>折扣</td><td><input type="text" name="A_rebate" value="<%= Server.HtmlEncode(Convert.ToString(eRs("A_rebate").Value)) %>" /></td></tr>
<tr><td>开始日期</td><td><input type="text" name="A_starttime" value="<%= eRs("A_starttime").Value %>" /></td></tr>
<tr><td>结束日期</td><td><input type="text" name="A_endtime" value="<%= eRs("A_endtime").Value %>" /></td></tr>
<tr><td>图片</td><td><input type="text" name="A_pic" value="<%= Server.HtmlEncode(Convert.ToString(eRs("A_pic").Value)) %>" /></td></tr>
<tr><td>网站名称</td><td><input type="text" name="A_webname" value="<%= Server.HtmlEncode(Convert.ToString(eRs("A_webname").Value)) %>" /></td></tr>
<tr><td>链接地址</td><td><input type="text" name="A_website" value="<%= Server.HtmlEncode(Convert.ToString(eRs("A_website").Value)) %>" /></td></tr>
<tr><td>说明</td><td><textarea name="A_explain" rows="3" cols="50"><%= Server.HtmlEncode(Convert.ToString(eRs("A_explain").Value)) %></textarea></td></tr>
<tr><td>状态</td><td><select name="A_unit"><option value="0">未审核</option><option value="1"<%= If(AppFun.IsTrue(eRs("A_unit").Value), " selected", "") %>>已审核</option></select></td></tr>
<tr><td></td><td><input type="submit" value="修改" /></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
