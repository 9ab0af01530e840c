<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Info_manage_add" %>
<html>
<head><title>为会员发布供求信息</title></head>
<body>
<form method="post" action="Info_manage_add.aspx?u=<%= Server.UrlEncode(Request.QueryString("u")) %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="I_userid" value="<%= Server.HtmlEncode(Request.QueryString("u")) %>" />
<input type="hidden" name="usertype" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("usertype"))) %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("page"))) %>" />
<input type="hidden" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("keyword"))) %>" />
<table border="1">
<tr><td>会员</td><td><%= Server.HtmlEncode(Request.QueryString("u")) %></td></tr>
<tr><td>类型</td><td><select name="I_Type"><% For t As Integer = 1 To 6 %><option value="<%= t %>"><%= AppFun.GetInfoTypeName(t) %></option><% Next %></select></td></tr>
<tr><td>标题</td><td><input type="text" name="I_title" size="60" /></td></tr>
<tr><td>行业</td><td><select name="s1"><% Dim bc = DBMS.Execute("select id,PBC_name from Asean_BigClass order by PBC_reorder desc,id")
Do While Not bc.EOF %><option value="<%= bc("id").Value %>"><%= Server.HtmlEncode(Convert.ToString(bc("PBC_name").Value)) %></option><% bc.MoveNext : Loop : bc.Close() %></select>
<select name="s2"><% Dim sc = DBMS.Execute("select s.id,s.PSC_name,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by s.PSC_bigid,s.id")
Do While Not sc.EOF %><option value="<%= sc("id").Value %>"><%= Server.HtmlEncode(Convert.ToString(sc("PBC_name").Value)) %> / <%= Server.HtmlEncode(Convert.ToString(sc("PSC_name").Value)) %></option><% sc.MoveNext : Loop : sc.Close() %></select></td></tr>
<tr><td>关键字</td><td><input type="text" name="I_Keyword" /> <input type="text" name="I_KeywordB" /> <input type="text" name="I_KeywordC" /></td></tr>
<tr><td>有效期（天）</td><td><select name="I_JzTime"><option value="10">10</option><option value="30" selected>30</option><option value="90">90</option><option value="180">180</option><option value="365">365</option></select></td></tr>
<tr><td>详细说明</td><td><textarea name="I_explain" rows="6" cols="60"></textarea></td></tr>
<tr><td>规格</td><td><input type="text" name="I_specification" /></td></tr>
<tr><td>数量</td><td><input type="text" name="I_CountNumber" /></td></tr>
<tr><td>包装</td><td><input type="text" name="I_packageexplain" /></td></tr>
<tr><td>价格</td><td><input type="text" name="I_price" /></td></tr>
<tr><td>图片</td><td><input type="text" name="I_Pic" /> 缩略图 <input type="text" name="I_smallPic" /> <a href="OpenMyPic.aspx?userid=<%= Server.UrlEncode(Request.QueryString("u")) %>&strnum=I_Pic" target="_blank">从会员图库选择</a></td></tr>
</table>
<input type="submit" value="发布" />
</form>
</body>
</html>
<% Page_Loaded() %>
