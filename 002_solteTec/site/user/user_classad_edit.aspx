<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_classad_edit" %>
<html>
<head><title>修改分类信息</title></head>
<body>
<% If Not Rs.EOF Then %>
<form name="classad" method="post" action="user_classad_edit.aspx?id=<%= Rs("adid").Value %>">
<input type="hidden" name="send" value="add" />
<table>
<tr><td>类别</td><td><select name="dlei"><% Dim ct = DBMS.Execute("select name from Asean_classadtype order by indexid,id")
Do While Not ct.EOF %><option value="<%= Server.HtmlEncode("" & ct("name").Value) %>"<% If "" & ct("name").Value = "" & Rs("type").Value Then %> selected="selected"<% End If %>><%= Server.HtmlEncode("" & ct("name").Value) %></option><% ct.MoveNext : Loop : ct.Close() %></select></td></tr>
<tr><td>标题</td><td><input type="text" name="dtitle" value="<%= Server.HtmlEncode("" & Rs("title").Value) %>" /></td></tr>
<tr><td>标题颜色</td><td><input type="text" name="dcolor" value="<%= Server.HtmlEncode("" & Rs("color").Value) %>" /> 背景色 <input type="text" name="dbgcolor1" value="<%= Server.HtmlEncode("" & Rs("bgcolor1").Value) %>" /> 粗体 <select name="dcu"><option value="0">否</option><option value="1"<% If "" & Rs("cu").Value = "1" Then %> selected="selected"<% End If %>>是</option></select></td></tr>
<tr><td>图片</td><td><select name="dispic"><option value="no">无图</option><option value="yes"<% If "" & Rs("ispic").Value = "yes" Then %> selected="selected"<% End If %>>有图</option></select> <input type="text" name="dpic" id="dpic" value="<%= Server.HtmlEncode("" & Rs("pic").Value) %>" /> <input type="hidden" name="dsmallpic" id="dsmallpic" /><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=dpic&amp;imgsmall=dsmallpic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td>内容</td><td><textarea name="dtext" rows="8" cols="60"><%= Server.HtmlEncode("" & Rs("text").Value) %></textarea></td></tr>
<tr><td>联系人</td><td><input type="text" name="dusername" value="<%= Server.HtmlEncode("" & Rs("username").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="dtel" value="<%= Server.HtmlEncode("" & Rs("tel").Value) %>" /></td></tr>
<tr><td>证件号码</td><td><input type="text" name="dcardid" value="<%= Server.HtmlEncode("" & Rs("cardid").Value) %>" /></td></tr>
<tr><td>有效期</td><td><select name="dstop"><option value="7">一周</option><option value="30" selected="selected">一个月</option><option value="90">三个月</option><option value="365">一年</option></select> 当前到期 <%= Rs("stop").Value %></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
<% Else %>
<p>找不到该信息。</p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
