<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_adv_sendcompany" %>
<html>
<head><title>推广企业</title></head>
<body>
<form name="adv" method="post" action="user_adv_sendcompany.aspx?action=add">
<% Dim co = DBMS.ExecCommand("select id from Asean_Company where C_userid=?", AppConst.CookieUserID) %>
<input type="hidden" name="companyid" value="<%= If(co.EOF, "", co("id").Value) %>" />
<table>
<tr><td>推广方式</td><td><select name="c_unit">
<option value="1">推荐企业（<%= sRs("company_tj").Value %> 积分）</option>
<option value="2">招聘企业（<%= sRs("company_job").Value %> 积分）</option>
<option value="4">商机推荐企业（<%= sRs("company_info").Value %> 积分）</option>
<option value="5">产品推荐企业（<%= sRs("company_products").Value %> 积分）</option>
<option value="6">企业库推荐企业（<%= sRs("company_company").Value %> 积分）</option>
<option value="7">热门企业（<%= sRs("company_hot").Value %> 积分）</option>
</select></td></tr>
<tr><td>到期时间</td><td><input type="text" name="C_dqtime" value="<%= Date.Today.AddMonths(1).ToString("yyyy-MM-dd") %>" /></td></tr>
<tr><td></td><td><input type="submit" value="提交" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
