<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Classad_MakeHtml" %>
<html>
<head><title>生成分类广告</title></head>
<body>
<p><a href="Admin_MakeHtml.aspx?action=33">生成全部分类广告页</a> | <a href="Admin_MakeHtml.aspx?action=35">只生成未生成的</a> | <a href="Admin_MakeHtml.aspx?action=0">生成进度</a></p>
<form method="post" action="Classad_MakeHtml.aspx">
关键字 <input type="text" name="keyword" /> <input type="submit" value="搜索" />
类别：<% Do While Not Rs_Lei.EOF %><a href="Classad_MakeHtml.aspx?type=<%= Server.UrlEncode(Convert.ToString(Rs_Lei("name").Value)) %>"><%= Server.HtmlEncode(Convert.ToString(Rs_Lei("name").Value)) %></a> <% Rs_Lei.MoveNext : Loop %>
</form>
<p><%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form method="post" action="Admin_MakeHtml.aspx?action=34">
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>类别</th><th>静态页</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="adid" value="<%= Rs("adid").Value %>" /></td>
<td><%= Rs("adid").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("type").Value)) %></td>
<td><%= CheckHtml() %></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="生成选中的分类广告" />
</form>
</body>
</html>
<% Page_Loaded() %>
