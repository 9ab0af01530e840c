<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_adv_siteedit" %>
<html>
<head><title>修改广告位</title></head>
<body>
<% If eRs.EOF Then %>
<p>未找到该广告位。<a href="Admin_Adv_site.aspx">返回</a></p>
<% Else %>
<form method="post" action="Admin_adv_siteedit.aspx?action=add">
<input type="hidden" name="id" value="<%= eRs("id").Value %>" />
<table>
<tr><td>广告类型</td><td><select name="typeid"><%= Convert.ToString(AppFun.GetAdTypeOptions()).Replace("value=""" & eRs("S_typeid").Value & """", "value=""" & eRs("S_typeid").Value & """ selected") %></select></td></tr>
<tr><td>广告位名称</td><td><input type="text" name="S_sortname" value="<%= Server.HtmlEncode(Convert.ToString(eRs("S_sortname").Value)) %>" /></td></tr>
<tr><td>所需积分（每30天）</td><td><input type="text" name="S_jifeng" value="<%= eRs("S_jifeng").Value %>" /></td></tr>
<tr><td>折扣</td><td><input type="text" name="S_rebate" value="<%= Server.HtmlEncode(Convert.ToString(eRs("S_rebate").Value)) %>" /></td></tr>
<tr><td>宽度</td><td><input type="text" name="S_w" value="<%= eRs("S_w").Value %>" /></td></tr>
<tr><td>高度</td><td><input type="text" name="S_H" value="<%= eRs("S_h").Value %>" /></td></tr>
<tr><td>列表显示个数</td><td><input type="text" name="S_num" value="<%= eRs("S_num").Value %>" /></td></tr>
<tr><td>说明</td><td><textarea name="S_remark" rows="3" cols="50"><%= Server.HtmlEncode(Convert.ToString(eRs("S_remark").Value)) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="修改" /> <a href="Admin_Adv_site.aspx">返回</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
