<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_shopping_manage_edit" %>
<html>
<head><title>修改商品</title></head>
<body>
<% If Rs.EOF Then %>
<p>该产品不存在</p>
<% Else
   Dim v As Func(Of String, String) = Function(n) Server.HtmlEncode(Convert.ToString(Rs(n).Value)) %>
<form method="post" action="shopping_manage_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table border="1">
<tr><td>名称</td><td><input type="text" name="P_name" value="<%= v("P_name") %>" /></td></tr>
<tr><td>型号</td><td><input type="text" name="P_pattern" value="<%= v("P_pattern") %>" /></td></tr>
<tr><td>行业</td><td><select name="s1"><% Dim bc = DBMS.Execute("select id,PBC_name from Asean_BigClass order by PBC_reorder desc,id")
Do While Not bc.EOF %><option value="<%= bc("id").Value %>" <%= If(Convert.ToString(bc("id").Value) = Convert.ToString(Rs("P_BigClassId").Value), "selected", "") %>><%= Server.HtmlEncode(Convert.ToString(bc("PBC_name").Value)) %></option><% bc.MoveNext : Loop : bc.Close() %></select>
<select name="s2"><% Dim sc = DBMS.Execute("select s.id,s.PSC_name,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by s.PSC_bigid,s.id")
Do While Not sc.EOF %><option value="<%= sc("id").Value %>" <%= If(Convert.ToString(sc("id").Value) = Convert.ToString(Rs("P_SmallClassId").Value), "selected", "") %>><%= Server.HtmlEncode(Convert.ToString(sc("PBC_name").Value)) %> / <%= Server.HtmlEncode(Convert.ToString(sc("PSC_name").Value)) %></option><% sc.MoveNext : Loop : sc.Close() %></select></td></tr>
<tr><td>产地</td><td><input type="text" name="P_from" value="<%= v("P_from") %>" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="P_Keyword" value="<%= v("P_Keyword") %>" /></td></tr>
<tr><td>价格</td><td><input type="text" name="P_price" value="<%= v("P_price") %>" /></td></tr>
<tr><td>会员</td><td><input type="text" name="P_Userid" value="<%= v("P_userid") %>" /></td></tr>
<tr><td>说明</td><td><textarea name="P_explain" rows="6" cols="60"><%= v("P_Explain") %></textarea></td></tr>
</table>
<input type="submit" value="保存" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
