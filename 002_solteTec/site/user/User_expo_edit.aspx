<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.user_User_expo_edit" %>
<html>
<head><title>修改展会</title></head>
<body>
<form name="expo" method="post" action="User_expo_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="Send" value="ok" />
<table>
<tr><td>类别</td><td><select name="BigClassID"><option value="0">未分类</option><% Dim bc = DBMS.Execute("select ID,ClassName from Asean_expobigclass order by ordernum,ID")
Do While Not bc.EOF %><option value="<%= bc("ID").Value %>"<% If "" & bc("ID").Value = "" & Rs("BigClassID").Value Then %> selected="selected"<% End If %>><%= bc("ClassName").Value %></option><% bc.MoveNext : Loop : bc.Close() %></select><input type="hidden" name="SmlClassid" value="0" /></td></tr>
<tr><td>展会名称</td><td><input type="text" name="Title" value="<%= Server.HtmlEncode("" & Rs("Title").Value) %>" /> 颜色 <input type="text" name="Biaoticolor" size="8" value="<%= Server.HtmlEncode("" & Rs("Biaoticolor").Value) %>" /></td></tr>
<tr><td>作者</td><td><input type="text" name="Author" value="<%= Server.HtmlEncode("" & Rs("Author").Value) %>" /></td></tr>
<tr><td>来源</td><td><input type="text" name="Source" value="<%= Server.HtmlEncode("" & Rs("Source").Value) %>" /></td></tr>
<tr><td>编辑</td><td><input type="text" name="EditAuthor" value="<%= Server.HtmlEncode("" & Rs("EditAuthor").Value) %>" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="keyword" value="<%= Server.HtmlEncode("" & Rs("keyword").Value) %>" /></td></tr>
<tr><td>展会地址</td><td><input type="text" name="address" value="<%= Server.HtmlEncode("" & Rs("address").Value) %>" /></td></tr>
<tr><td>开始时间</td><td><input type="text" name="Begintime" value="<%= Server.HtmlEncode("" & Rs("Begintime").Value) %>" /></td></tr>
<tr><td>结束时间</td><td><input type="text" name="endtime" value="<%= Server.HtmlEncode("" & Rs("endtime").Value) %>" /></td></tr>
<tr><td>主办单位</td><td><input type="text" name="front" value="<%= Server.HtmlEncode("" & Rs("front").Value) %>" /></td></tr>
<tr><td>承办单位</td><td><input type="text" name="undertake" value="<%= Server.HtmlEncode("" & Rs("undertake").Value) %>" /></td></tr>
<tr><td>联系人</td><td><input type="text" name="linkman" value="<%= Server.HtmlEncode("" & Rs("linkman").Value) %>" /></td></tr>
<tr><td>联系电话</td><td><%= Rs("linktel").Value %><br /><input type="text" name="linktel1" size="4" />-<input type="text" name="linktel2" size="4" />-<input type="text" name="linktel3" size="10" />-<input type="text" name="linktel4" size="4" /></td></tr>
<tr><td>联系地址</td><td><input type="text" name="linkaddress" value="<%= Server.HtmlEncode("" & Rs("linkaddress").Value) %>" /></td></tr>
<tr><td>电子邮箱</td><td><input type="text" name="linkmail" value="<%= Server.HtmlEncode("" & Rs("linkmail").Value) %>" /></td></tr>
<tr><td>邮政编码</td><td><input type="text" name="linkcode" value="<%= Server.HtmlEncode("" & Rs("linkcode").Value) %>" /></td></tr>
<tr><td>手机</td><td><input type="text" name="linkmobile" value="<%= Server.HtmlEncode("" & Rs("linkmobile").Value) %>" /></td></tr>
<tr><td>评分</td><td><input type="text" name="Rate" value="<%= Rs("Rate").Value %>" /></td></tr>
<tr><td>图片</td><td><input type="checkbox" name="Isphoto" value="1" /> <input type="text" name="Photo" value="<%= Server.HtmlEncode("" & Rs("Photo").Value) %>" /></td></tr>
<tr><td>介绍</td><td><textarea name="Content" rows="10" cols="60"><%= Server.HtmlEncode("" & Rs("Content").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
