<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Company_set" %>
<html>
<head><title>企业推荐设置</title></head>
<body>
<% If rs.EOF Then %>
<p>该企业不存在</p>
<% Else %>
<form method="post" action="Company_set.aspx?action=up&id=<%= rs("id").Value %>">
<input type="hidden" name="tj" value="<%= Server.HtmlEncode(Convert.ToString(Request("tj"))) %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode(Convert.ToString(Request("page"))) %>" />
<p>企业 <%= rs("id").Value %> 的推荐属性：</p>
<input type="checkbox" name="C_Unit" value="1" <%= TuiJianType(1) %> />网站首页推荐
<input type="checkbox" name="C_Unit" value="2" <%= TuiJianType(2) %> />人才频道推荐
<input type="checkbox" name="C_Unit" value="4" <%= TuiJianType(4) %> />商机频道推荐
<input type="checkbox" name="C_Unit" value="5" <%= TuiJianType(5) %> />产品频道推荐
<input type="checkbox" name="C_Unit" value="6" <%= TuiJianType(6) %> />企业大全推荐
<input type="checkbox" name="C_Unit" value="7" <%= TuiJianType(7) %> />热门推荐
<br /><input type="submit" value="保存" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
