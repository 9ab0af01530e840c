<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_company_payedit" %>
<html>
<head><title>修改支付方式</title></head>
<body>
<% If rs.EOF Then %>
<p>找不到相应记录！<a href="User_company_pay.aspx">返回</a></p>
<% Else %>
<form name="editbank" method="post" action="User_company_payedit.aspx?Action=SaveAdd&amp;id=<%= rs("id").Value %>">
<table>
<tr><td>名称</td><td><input type="text" name="banktitle" value="<%= Server.HtmlEncode("" & rs("banktitle").Value) %>" /></td></tr>
<tr><td>开户银行</td><td><input type="text" name="bankname" value="<%= Server.HtmlEncode("" & rs("bankname").Value) %>" /></td></tr>
<tr><td>类型</td><td><input type="text" name="Banktype" value="<%= Server.HtmlEncode("" & rs("Banktype").Value) %>" /></td></tr>
<tr><td>帐号</td><td><input type="text" name="banknumber" value="<%= Server.HtmlEncode("" & rs("banknumber").Value) %>" /></td></tr>
<tr><td>设为默认</td><td><input type="checkbox" name="istrue" value="1" <% If "" & rs("istrue").Value = "1" Then %>checked="checked"<% End If %> /></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
