<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_Friend_address" %>
<html>
<head><title>通讯录</title></head>
<body>
<table border="1">
<tr><th>姓名</th><th>公司</th><th>电话</th><th>手机</th><th>E-mail</th><th>分组</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not rs.EOF And i < rs.PageSize %>
<tr><td><a href="user_Friend_editaddress.aspx?Id=<%= rs("Id").Value %>"><%= Server.HtmlEncode("" & rs("friendname").Value) %></a></td><td><%= Server.HtmlEncode("" & rs("company").Value) %></td><td><%= Server.HtmlEncode("" & rs("Tel").Value) %></td><td><%= Server.HtmlEncode("" & rs("mobile").Value) %></td><td><%= Server.HtmlEncode("" & rs("Email").Value) %></td><td><%= Server.HtmlEncode("" & rs("selectclass").Value) %></td>
<td><a href="user_Friend_editaddress.aspx?Id=<%= rs("Id").Value %>">修改</a> <a href="user_Friend_address.aspx?send=Del&amp;Id=<%= rs("Id").Value %>">删除</a></td></tr>
<% i += 1 : rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To rs.PageCount %><a href="user_Friend_address.aspx?page=<%= p %>"><%= p %></a> <% Next %></p>
<form name="address" method="post" action="user_Friend_address.aspx">
<input type="hidden" name="addnotepad" value="ok" />
<table>
<tr><td>姓名</td><td><input type="text" name="friendname" /></td></tr>
<tr><td>性别</td><td><input type="text" name="sex" /></td></tr>
<tr><td>公司</td><td><input type="text" name="company" /></td></tr>
<tr><td>公司地址</td><td><input type="text" name="comaddre" /></td></tr>
<tr><td>住址</td><td><input type="text" name="address" /></td></tr>
<tr><td>电话</td><td><input type="text" name="Tel" /></td></tr>
<tr><td>传真</td><td><input type="text" name="Fax" /></td></tr>
<tr><td>手机</td><td><input type="text" name="mobile" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="Email" /></td></tr>
<tr><td>QQ</td><td><input type="text" name="qq" /></td></tr>
<tr><td>网站</td><td><input type="text" name="website" /></td></tr>
<tr><td>分组</td><td><input type="text" name="selectclass" /></td></tr>
<tr><td>备注</td><td><input type="text" name="remark" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
