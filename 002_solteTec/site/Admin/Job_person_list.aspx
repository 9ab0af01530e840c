<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Job_person_list" %>
<html>
<head><title>求职者管理</title></head>
<body>
<form method="get" action="Job_person_list.aspx">
用户名/姓名 <input type="text" name="key" value="<%= Server.HtmlEncode(Convert.ToString(key)) %>" /> <input type="submit" value="搜索" />
</form>
<p><%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<table border="1">
<tr><th>ID</th><th>用户名</th><th>姓名</th><th>性别</th><th>求职意向</th><th>电话</th><th>邮件</th><th>浏览</th><th>注册时间</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("uname").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("iname").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("sex").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("job").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("phone").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("email").Value)) %></td>
<td><%= Rs("click").Value %></td>
<td><%= Rs("idate").Value %></td>
<td><a href="Job_person_list.aspx?key=<%= Server.UrlEncode(Convert.ToString(key)) %>&del=<%= Server.UrlEncode(Convert.ToString(Rs("uname").Value)) %>" onclick="return confirm('删除该求职者帐号？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
</body>
</html>
<% Page_Loaded() %>
