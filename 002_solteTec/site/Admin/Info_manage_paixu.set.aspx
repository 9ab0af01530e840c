<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Info_manage_paixu_set" %>
<html>
<head><title>信息排序</title></head>
<body>
<% If rs.EOF Then %>
<p>该信息不存在</p>
<% Else %>
<form method="post" action="Info_manage_paixu.set.aspx?action=up&id=<%= rs("id").Value %>">
<input type="hidden" name="page" value="<%= Server.HtmlEncode(Convert.ToString(Request("page"))) %>" />
<input type="hidden" name="I_unit" value="<%= Server.HtmlEncode(Convert.ToString(Request("I_unit"))) %>" />
<p><%= Server.HtmlEncode(Convert.ToString(rs("I_title").Value)) %></p>
排序值 <input type="text" name="paixu" value="<%= rs("I_paixu").Value %>" />（数值越大越靠前，0为不排序）
<input type="submit" value="设置" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
