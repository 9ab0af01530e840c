<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_info_add" %>
<html>
<head><title>发布供求商机</title></head>
<body>
<p>联系人：<%= Server.HtmlEncode("" & StrM_Name) %>（<%= Server.HtmlEncode("" & StrM_email) %>）　电话：<%= Rs("M_Tel").Value %>　传真：<%= Rs("M_Fax").Value %>　手机：<%= Rs("M_Combined").Value %>　地址：<%= Rs("M_Adder").Value %></p>
<form name="info" method="post" action="user_info_add.aspx">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="company" value="<%= Server.HtmlEncode("" & Rs("C_name").Value) %>" />
<table>
<tr><td>类型</td><td><select name="I_Type"><option value="1">供应</option><option value="2">求购</option><option value="3">合作</option><option value="4">代理</option><option value="5">库存</option><option value="6">加工</option></select></td></tr>
<tr><td>标题</td><td><input type="text" name="I_title" /></td></tr>
<tr><td>行业</td><td><select name="s1"><% Dim bc = DBMS.Execute("select id,PBC_name from Asean_BigClass order by PBC_reorder desc,id")
Do While Not bc.EOF %><option value="<%= bc("id").Value %>"><%= bc("PBC_name").Value %></option><% bc.MoveNext : Loop : bc.Close() %></select>
<select name="s2"><% Dim sc = DBMS.Execute("select s.id,s.PSC_name,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by s.PSC_bigid,s.id")
Do While Not sc.EOF %><option value="<%= sc("id").Value %>"><%= sc("PBC_name").Value %> / <%= sc("PSC_name").Value %></option><% sc.MoveNext : Loop : sc.Close() %></select></td></tr>
<tr><td>关键字</td><td><input type="text" name="I_Keyword" /> <input type="text" name="I_KeywordB" /> <input type="text" name="I_KeywordC" /></td></tr>
<tr><td>有效期</td><td><select name="I_JzTime"><option value="10">10 天</option><option value="20">20 天</option><option value="30" selected="selected">30 天</option><option value="90">90 天</option></select></td></tr>
<tr><td>规格</td><td><input type="text" name="I_specification" /></td></tr>
<tr><td>数量</td><td><input type="text" name="I_CountNumber" /></td></tr>
<tr><td>包装</td><td><input type="text" name="I_packageexplain" /></td></tr>
<tr><td>图片</td><td><input type="text" name="I_Pic" id="I_Pic" /> <input type="hidden" name="I_smallPic" id="I_smallPic" /> <a href="OpenMyPic.aspx" target="_blank">从图库选择</a><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=I_Pic&amp;imgsmall=I_smallPic" width="400" height="40" frameborder="0"></iframe></td></tr>
<% If p_view = "ok" Then %>
<tr><td>图片二</td><td><input type="text" name="I_pic2" id="I_pic2" /> <input type="hidden" name="I_smallpic2" id="I_smallpic2" /> <a href="OpenMyPic.aspx?strnum=2" target="_blank">从图库选择</a><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=I_pic2&amp;imgsmall=I_smallpic2" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td>图片三</td><td><input type="text" name="I_pic3" id="I_pic3" /> <input type="hidden" name="I_smallpic3" id="I_smallpic3" /> <a href="OpenMyPic.aspx?strnum=3" target="_blank">从图库选择</a><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=I_pic3&amp;imgsmall=I_smallpic3" width="400" height="40" frameborder="0"></iframe></td></tr>
<% End If %>
<tr><td>详细说明</td><td><textarea name="I_explain" rows="8" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发布" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
