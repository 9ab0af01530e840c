<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_info_Edit" %>
<% Dim kw() As String = Split("" & rs("I_Keyword").Value & ",,", ",")
Dim p2() As String = Split("" & rs("I_pic_2").Value & "|", "|")
Dim p3() As String = Split("" & rs("I_pic_3").Value & "|", "|") %>
<html>
<head><title>修改供求商机</title></head>
<body>
<p>联系人：<%= Server.HtmlEncode("" & rsm("M_name").Value) %>（<%= Server.HtmlEncode("" & rsm("M_email").Value) %>）</p>
<form name="info" method="post" action="user_info_Edit.aspx?Id=<%= rs("id").Value %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="Id" value="<%= rs("id").Value %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode("" & Request.QueryString("page")) %>" />
<input type="hidden" name="company" value="<%= Server.HtmlEncode("" & rs("I_company").Value) %>" />
<table>
<tr><td>类型</td><td><select name="I_Type"><% For t As Integer = 1 To 6 %><option value="<%= t %>" <% If "" & rs("I_Type").Value = t.ToString() Then %>selected="selected"<% End If %>><%= CType(t, InfoType).ToString() %></option><% Next %></select></td></tr>
<tr><td>标题</td><td><input type="text" name="I_title" value="<%= Server.HtmlEncode("" & rs("I_title").Value) %>" /></td></tr>
<tr><td>行业</td><td><select name="s1"><% Dim bc = DBMS.Execute("select id,PBC_name from Asean_BigClass order by PBC_reorder desc,id")
Do While Not bc.EOF %><option value="<%= bc("id").Value %>" <% If "" & bc("id").Value = "" & rs("I_BigClassId").Value Then %>selected="selected"<% End If %>><%= bc("PBC_name").Value %></option><% bc.MoveNext : Loop : bc.Close() %></select>
<select name="s2"><% Dim sc = DBMS.Execute("select s.id,s.PSC_name,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by s.PSC_bigid,s.id")
Do While Not sc.EOF %><option value="<%= sc("id").Value %>" <% If "" & sc("id").Value = "" & rs("I_SmallClassId").Value Then %>selected="selected"<% End If %>><%= sc("PBC_name").Value %> / <%= sc("PSC_name").Value %></option><% sc.MoveNext : Loop : sc.Close() %></select></td></tr>
<tr><td>关键字</td><td><input type="text" name="I_Keyword" value="<%= Server.HtmlEncode(kw(0)) %>" /> <input type="text" name="I_KeywordB" value="<%= Server.HtmlEncode(kw(1)) %>" /> <input type="text" name="I_KeywordC" value="<%= Server.HtmlEncode(kw(2)) %>" /></td></tr>
<tr><td>有效期</td><td><%= GetDateDiff() %> 天（至 <%= rs("I_JzTime").Value %>）</td></tr>
<tr><td>规格</td><td><input type="text" name="I_specification" value="<%= Server.HtmlEncode("" & rs("I_specification").Value) %>" /></td></tr>
<tr><td>数量</td><td><input type="text" name="I_CountNumber" value="<%= Server.HtmlEncode("" & rs("I_CountNumber").Value) %>" /></td></tr>
<tr><td>包装</td><td><input type="text" name="I_packageexplain" value="<%= Server.HtmlEncode("" & rs("I_packageexplain").Value) %>" /></td></tr>
<tr><td>图片</td><td><input type="text" name="I_Pic" id="I_Pic" value="<%= Server.HtmlEncode("" & rs("I_Pic").Value) %>" /> <input type="hidden" name="I_smallPic" id="I_smallPic" value="<%= Server.HtmlEncode("" & rs("I_smallPic").Value) %>" /> <a href="OpenMyPic.aspx" target="_blank">从图库选择</a><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=I_Pic&amp;imgsmall=I_smallPic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td>图片二</td><td><input type="text" name="I_pic2" id="I_pic2" value="<%= Server.HtmlEncode(p2(0)) %>" /> <input type="hidden" name="I_smallpic2" id="I_smallpic2" value="<%= Server.HtmlEncode(p2(1)) %>" /></td></tr>
<tr><td>图片三</td><td><input type="text" name="I_pic3" id="I_pic3" value="<%= Server.HtmlEncode(p3(0)) %>" /> <input type="hidden" name="I_smallpic3" id="I_smallpic3" value="<%= Server.HtmlEncode(p3(1)) %>" /></td></tr>
<tr><td>详细说明</td><td><textarea name="I_explain" rows="8" cols="60"><%= Server.HtmlEncode("" & rs("I_explain").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
