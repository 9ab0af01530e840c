<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Info_manage_edit" %>
<html>
<head><title>修改供求信息</title></head>
<body>
<% If rs.EOF Then %>
<p>该信息不存在</p>
<% Else
   Dim v As Func(Of String, String) = Function(n) Server.HtmlEncode(Convert.ToString(rs(n).Value)) %>
<form method="post" action="Info_manage_edit.aspx?id=<%= rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table border="1">
<tr><td>类型</td><td><select name="I_type"><% For t As Integer = 1 To 6 %><option value="<%= t %>" <%= If(AppFun.IsNull(rs("I_type").Value, 0) = t, "selected", "") %>><%= AppFun.GetInfoTypeName(t) %></option><% Next %></select></td></tr>
<tr><td>标题</td><td><input type="text" name="I_title" value="<%= v("I_title") %>" size="60" /></td></tr>
<tr><td>行业</td><td><select name="s1"><% Dim bc = DBMS.Execute("select id,PBC_name from Asean_BigClass order by PBC_reorder desc,id")
Do While Not bc.EOF %><option value="<%= bc("id").Value %>" <%= If(Convert.ToString(bc("id").Value) = Convert.ToString(rs("I_BigClassId").Value), "selected", "") %>><%= Server.HtmlEncode(Convert.ToString(bc("PBC_name").Value)) %></option><% bc.MoveNext : Loop : bc.Close() %></select>
<select name="s2"><% Dim sc = DBMS.Execute("select s.id,s.PSC_name,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by s.PSC_bigid,s.id")
Do While Not sc.EOF %><option value="<%= sc("id").Value %>" <%= If(Convert.ToString(sc("id").Value) = Convert.ToString(rs("I_SmallClassId").Value), "selected", "") %>><%= Server.HtmlEncode(Convert.ToString(sc("PBC_name").Value)) %> / <%= Server.HtmlEncode(Convert.ToString(sc("PSC_name").Value)) %></option><% sc.MoveNext : Loop : sc.Close() %></select></td></tr>
<tr><td>规格</td><td><input type="text" name="s3" value="<%= v("I_specification") %>" /></td></tr>
<tr><td>数量</td><td><input type="text" name="I_CountNumber" value="<%= v("I_CountNumber") %>" /></td></tr>
<tr><td>价格</td><td><input type="text" name="I_price" value="<%= v("I_price") %>" /></td></tr>
<tr><td>包装</td><td><input type="text" name="I_packageexplain" value="<%= v("I_packageexplain") %>" /></td></tr>
<tr><td>详细说明</td><td><textarea name="I_explain" rows="6" cols="60"><%= v("I_explain") %></textarea></td></tr>
<tr><td>会员</td><td><input type="text" name="I_Userid" value="<%= v("I_userid") %>" /></td></tr>
</table>
<input type="submit" value="保存" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
