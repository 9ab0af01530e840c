<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.user_User_news_add" %>
<html>
<head><title>发布公司新闻</title></head>
<body>
<form name="news" method="post" action="User_news_add.aspx">
<input type="hidden" name="Send" value="ok" />
<table>
<tr><td>类别</td><td><select name="BigClassID"><option value="0">未分类</option><% Dim bc = DBMS.Execute("select ID,ClassName from Asean_CoNewsbigclass order by ordernum,ID")
Do While Not bc.EOF %><option value="<%= bc("ID").Value %>"><%= bc("ClassName").Value %></option><% bc.MoveNext : Loop : bc.Close() %></select><input type="hidden" name="SmlClassid" value="0" /></td></tr>
<tr><td>标题</td><td><input type="text" name="Title" /> 颜色 <input type="text" name="Biaoticolor" size="8" /></td></tr>
<tr><td>作者</td><td><input type="text" name="Author" /></td></tr>
<tr><td>来源</td><td><input type="text" name="Source" /></td></tr>
<tr><td>编辑</td><td><input type="text" name="EditAuthor" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="keyword" /></td></tr>
<tr><td>评分</td><td><select name="Rate"><option value="0">0</option><option value="1">1</option><option value="2">2</option><option value="3" selected="selected">3</option><option value="4">4</option><option value="5">5</option></select></td></tr>
<tr><td>图片新闻</td><td><input type="checkbox" name="Isphoto" value="1" /> 图片 <input type="text" name="Photo" /></td></tr>
<tr><td>内容</td><td><textarea name="Content" rows="10" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发布" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
