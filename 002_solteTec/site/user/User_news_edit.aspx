<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.user_User_news_edit" %>
<html>
<head><title>修改公司新闻</title></head>
<body>
<form name="news" method="post" action="User_news_edit.aspx?id=<%= ers("id").Value %>">
<input type="hidden" name="Send" value="ok" />
<table>
<tr><td>类别</td><td><select name="BigClassID"><option value="0">未分类</option><% Dim bc = DBMS.Execute("select ID,ClassName from Asean_CoNewsbigclass order by ordernum,ID")
Do While Not bc.EOF %><option value="<%= bc("ID").Value %>"<% If "" & bc("ID").Value = "" & ers("BigClassID").Value Then %> selected="selected"<% End If %>><%= bc("ClassName").Value %></option><% bc.MoveNext : Loop : bc.Close() %></select><input type="hidden" name="SmlClassid" value="<%= ers("SmlClassid").Value %>" /></td></tr>
<tr><td>标题</td><td><input type="text" name="Title" value="<%= Server.HtmlEncode("" & ers("Title").Value) %>" /> 颜色 <input type="text" name="Biaoticolor" size="8" value="<%= Server.HtmlEncode("" & ers("Biaoticolor").Value) %>" /></td></tr>
<tr><td>作者</td><td><input type="text" name="Author" value="<%= Server.HtmlEncode("" & ers("Author").Value) %>" /></td></tr>
<tr><td>来源</td><td><input type="text" name="Source" value="<%= Server.HtmlEncode("" & ers("Source").Value) %>" /></td></tr>
<tr><td>编辑</td><td><input type="text" name="EditAuthor" value="<%= Server.HtmlEncode("" & ers("EditAuthor").Value) %>" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="keyword" value="<%= Server.HtmlEncode("" & ers("keyword").Value) %>" /></td></tr>
<tr><td>评分</td><td><input type="text" name="Rate" value="<%= ers("Rate").Value %>" /></td></tr>
<tr><td>图片新闻</td><td><input type="checkbox" name="Isphoto" value="1"<% If "" & ers("Isphoto").Value = "1" Then %> checked="checked"<% End If %> /> 图片 <input type="text" name="Photo" value="<%= Server.HtmlEncode("" & ers("Photo").Value) %>" /></td></tr>
<tr><td>内容</td><td><textarea name="Content" rows="10" cols="60"><%= Server.HtmlEncode("" & ers("Content").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
