<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_products_manage_set" %>
<html>
<head><title>产品审核与推荐</title></head>
<body>
<form method="post" action="products_manage_set.aspx?action=up&id=<%= rs("id").Value %>">
<input type="hidden" name="id" value="<%= rs("id").Value %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode(Convert.ToString(Request("page"))) %>" />
<input type="hidden" name="referrer" value="<%= Server.HtmlEncode(Convert.ToString(Request.ServerVariables("HTTP_REFERER"))) %>" />
<input type="hidden" name="strid" value="<%= rs("id").Value %>" />
<input type="hidden" name="Struserid" value="<%= Server.HtmlEncode(Convert.ToString(rs("p_userid").Value)) %>" />
<input type="hidden" name="stremail" value="<%= Server.HtmlEncode(Convert.ToString(stremail)) %>" />
<input type="hidden" name="strmname" value="<%= Server.HtmlEncode(Convert.ToString(strmname)) %>" />
<input type="hidden" name="strtitle" value="<%= Server.HtmlEncode(Convert.ToString(strtitle)) %>" />
<table border="1">
<tr><td>产品</td><td><%= Server.HtmlEncode(Convert.ToString(rs("P_name").Value)) %>（<%= Server.HtmlEncode(Convert.ToString(rs("p_userid").Value)) %>，<%= Server.HtmlEncode(Convert.ToString(strmname)) %>，<%= Server.HtmlEncode(Convert.ToString(stremail)) %>）</td></tr>
<tr><td>审核</td><td><input type="radio" name="P_Unit" value="1" <%= If(AppFun.IsNull(rs("P_Unit").Value, 0) = 1, "checked", "") %> />已审核 <input type="radio" name="P_Unit" value="0" <%= If(AppFun.IsNull(rs("P_Unit").Value, 0) = 1, "", "checked") %> />未审核</td></tr>
<tr><td>推荐</td><td><input type="radio" name="P_Unitb" value="0" <%= If(AppFun.IsNull(rs("P_unitb").Value, 0) = 0, "checked", "") %> />无 <input type="radio" name="P_Unitb" value="1" <%= If(AppFun.IsNull(rs("P_unitb").Value, 0) = 1, "checked", "") %> />推荐 <input type="radio" name="P_Unitb" value="3" <%= If(AppFun.IsNull(rs("P_unitb").Value, 0) = 3, "checked", "") %> />热门</td></tr>
</table>
<input type="submit" value="设置" />
</form>
</body>
</html>
<% Page_Loaded() %>
