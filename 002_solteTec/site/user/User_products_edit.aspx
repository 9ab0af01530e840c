<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_edit" %>
<% Dim isNew As Boolean = pRs.EOF
Dim kw() As String = Split(If(isNew, "", "" & pRs("P_Keyword").Value) & ",,", ",")
Dim v As Func(Of String, String) = Function(c As String) If(isNew, "", Server.HtmlEncode("" & pRs(c).Value)) %>
<html>
<head><title><% If isNew Then %>发布产品<% Else %>修改产品<% End If %></title></head>
<body>
<p>联系人：<%= Server.HtmlEncode("" & StrM_Name) %>（<%= Server.HtmlEncode("" & StrM_email) %>）</p>
<form name="product" method="post" action="User_products_edit.aspx?Id=<%= v("id") %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="ID" value="<%= v("id") %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode("" & Request("page")) %>" />
<input type="hidden" name="P_M_Habitus" value="<%= P_M_Habitus %>" />
<input type="hidden" name="StrM_email" value="<%= Server.HtmlEncode("" & StrM_email) %>" />
<table>
<tr><td>产品名称</td><td><input type="text" name="P_name" value="<%= v("P_name") %>" /></td></tr>
<tr><td>型号</td><td><input type="text" name="P_pattern" value="<%= v("P_pattern") %>" /></td></tr>
<tr><td>产地</td><td><input type="text" name="P_from" value="<%= v("P_from") %>" /></td></tr>
<tr><td>行业</td><td><select name="s1"><% Dim bc = DBMS.Execute("select id,PBC_name from Asean_BigClass order by PBC_reorder desc,id")
Do While Not bc.EOF %><option value="<%= bc("id").Value %>" <% If "" & bc("id").Value = v("P_BigClassID") Then %>selected="selected"<% End If %>><%= bc("PBC_name").Value %></option><% bc.MoveNext : Loop : bc.Close() %></select>
<select name="s2"><% Dim sc = DBMS.Execute("select s.id,s.PSC_name,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by s.PSC_bigid,s.id")
Do While Not sc.EOF %><option value="<%= sc("id").Value %>" <% If "" & sc("id").Value = v("P_SmallClassID") Then %>selected="selected"<% End If %>><%= sc("PBC_name").Value %> / <%= sc("PSC_name").Value %></option><% sc.MoveNext : Loop : sc.Close() %></select></td></tr>
<tr><td>产品系列</td><td><select name="P_MyClassID"><option value="0">未分类</option><% Dim mc = DBMS.ExecCommand("select id,MC_Name from Asean_MemberClass where MC_Userid=? order by MC_OrderBy desc", AppConst.CookieUserID)
Do While Not mc.EOF %><option value="<%= mc("id").Value %>" <% If "" & mc("id").Value = v("P_MyClassID") Then %>selected="selected"<% End If %>><%= mc("MC_Name").Value %></option><% mc.MoveNext : Loop : mc.Close() %></select></td></tr>
<tr><td>关键字</td><td><input type="text" name="P_Keyword" value="<%= Server.HtmlEncode(kw(0)) %>" /> <input type="text" name="P_KeywordB" value="<%= Server.HtmlEncode(kw(1)) %>" /> <input type="text" name="P_KeywordC" value="<%= Server.HtmlEncode(kw(2)) %>" /></td></tr>
<tr><td>价格</td><td><input type="text" name="P_price" value="<%= v("P_price") %>" /> 单位 <input type="text" name="P_danwei" value="<%= v("P_danwei") %>" size="6" /></td></tr>
<tr><td>类别</td><td><select name="P_type"><% For t As Integer = 0 To 3 %><option value="<%= t %>" <% If v("P_type") = t.ToString() Then %>selected="selected"<% End If %>><%= Choose(t + 1, "正常产品", "新品上市", "促销产品", "热卖产品") %></option><% Next %></select></td></tr>
<tr><td>网上商店</td><td><input type="checkbox" name="Isprice" value="1" <% If v("Isprice") = "1" Then %>checked="checked"<% End If %> />在网上商店出售</td></tr>
<tr><td>加密</td><td><input type="checkbox" name="P_safe" value="1" <% If v("P_safe") = "1" Then %>checked="checked"<% End If %> />访问需要<a href="User_products_Password.aspx">产品密码</a></td></tr>
<tr><td>企业推荐</td><td><input type="checkbox" name="P_mb_tj" value="1" <% If v("P_mb_tj") = "1" Then %>checked="checked"<% End If %> /></td></tr>
<tr><td>图片</td><td><input type="text" name="P_Pic" id="P_Pic" value="<%= v("P_Pic") %>" /> <input type="hidden" name="P_smallPic" id="P_smallPic" value="<%= v("P_smallPic") %>" /><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=P_Pic&amp;imgsmall=P_smallPic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td>详细说明</td><td><textarea name="P_Explain" rows="8" cols="60"><%= v("P_Explain") %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
