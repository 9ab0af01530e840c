<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_classad_add" %>
<html>
<head><title>发布分类信息</title></head>
<body>
<form name="classad" method="post" action="User_classad_add.aspx">
<input type="hidden" name="send" value="add" />
<table>
<tr><td>类别</td><td><select name="dlei"><% Dim ct = DBMS.Execute("select name from Asean_classadtype order by indexid,id")
Do While Not ct.EOF %><option value="<%= Server.HtmlEncode("" & ct("name").Value) %>"><%= Server.HtmlEncode("" & ct("name").Value) %></option><% ct.MoveNext : Loop : ct.Close() %></select></td></tr>
<tr><td>标题</td><td><input type="text" name="dtitle" /></td></tr>
<tr><td>标题颜色</td><td><input type="text" name="dcolor" value="#000000" /> 背景色 <input type="text" name="dbgcolor1" value="#FFFFFF" /> 粗体 <select name="dcu"><option value="0">否</option><option value="1">是</option></select></td></tr>
<tr><td>图片</td><td><select name="dispic"><option value="no">无图</option><option value="yes">有图</option></select> <input type="text" name="dpic" id="dpic" value="http://" /> <input type="hidden" name="dsmallpic" id="dsmallpic" /><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=dpic&amp;imgsmall=dsmallpic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td>内容</td><td><textarea name="dtext" rows="8" cols="60"></textarea></td></tr>
<% Dim m = DBMS.ExecCommand("select M_name,M_tel from Asean_Member where M_userid=?", AppConst.CookieUserID) %>
<tr><td>联系人</td><td><input type="text" name="dusername" value="<%= Server.HtmlEncode("" & m("M_name").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="dtel" value="<%= Server.HtmlEncode("" & m("M_tel").Value) %>" /></td></tr>
<% m.Close() %>
<tr><td>证件号码</td><td><input type="text" name="dcardid" /></td></tr>
<tr><td>有效期</td><td><select name="dstop"><option value="7">一周</option><option value="30" selected="selected">一个月</option><option value="90">三个月</option><option value="365">一年</option></select></td></tr>
<tr><td></td><td><input type="submit" value="发布" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
