<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_notepad_list" %>
<html>
<head><title>记事本</title></head>
<body>
<table border="1">
<tr><th>标题</th><th>分类</th><th>提醒</th><th>时间</th><th>已读</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><a href="User_notepad_detail.aspx?id=<%= Rs("id").Value %>"><%= Server.HtmlEncode("" & Rs("title").Value) %></a></td><td><%= Server.HtmlEncode("" & Rs("class").Value) %></td>
<td><%= Rs("remind").Value %> <%= Rs("remindtime").Value %></td><td><%= Rs("datatime").Value %></td><td><% If "" & Rs("readcheck").Value = "1" Then %>是<% Else %>否<% End If %></td>
<td><a href="User_notepad_list.aspx?send=Del&amp;Id=<%= Rs("id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="User_notepad_list.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
<form name="notepad" method="post" action="User_notepad_list.aspx">
<input type="hidden" name="addnotepad" value="ok" />
<table>
<tr><td>标题</td><td><input type="text" name="title" /></td></tr>
<tr><td>分类</td><td><select name="selectclass"><option value="工作">工作</option><option value="生活">生活</option><option value="其他">其他</option></select></td></tr>
<tr><td>提醒</td><td><input type="checkbox" name="aa" value="1" /> 提醒时间 <input type="text" name="remindtime" /></td></tr>
<tr><td>内容</td><td><textarea name="info" rows="6" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
