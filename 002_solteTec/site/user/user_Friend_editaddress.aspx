<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_Friend_editaddress" %>
<html>
<head><title>修改联系人</title></head>
<body>
<% If Not aRs.EOF Then %>
<form name="address" method="post" action="user_Friend_editaddress.aspx?Id=<%= aRs("Id").Value %>">
<input type="hidden" name="addnotepad" value="ok" />
<table>
<tr><td>姓名</td><td><input type="text" name="friendname" value="<%= Server.HtmlEncode("" & aRs("friendname").Value) %>" /></td></tr>
<tr><td>性别</td><td><input type="text" name="sex" value="<%= Server.HtmlEncode("" & aRs("sex").Value) %>" /></td></tr>
<tr><td>公司</td><td><input type="text" name="company" value="<%= Server.HtmlEncode("" & aRs("company").Value) %>" /></td></tr>
<tr><td>公司地址</td><td><input type="text" name="comaddre" value="<%= Server.HtmlEncode("" & aRs("comaddre").Value) %>" /></td></tr>
<tr><td>住址</td><td><input type="text" name="address" value="<%= Server.HtmlEncode("" & aRs("address").Value) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="Tel" value="<%= Server.HtmlEncode("" & aRs("Tel").Value) %>" /></td></tr>
<tr><td>传真</td><td><input type="text" name="Fax" value="<%= Server.HtmlEncode("" & aRs("Fax").Value) %>" /></td></tr>
<tr><td>手机</td><td><input type="text" name="mobile" value="<%= Server.HtmlEncode("" & aRs("mobile").Value) %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="Email" value="<%= Server.HtmlEncode("" & aRs("Email").Value) %>" /></td></tr>
<tr><td>QQ</td><td><input type="text" name="qq" value="<%= Server.HtmlEncode("" & aRs("qq").Value) %>" /></td></tr>
<tr><td>网站</td><td><input type="text" name="website" value="<%= Server.HtmlEncode("" & aRs("website").Value) %>" /></td></tr>
<tr><td>分组</td><td><input type="text" name="selectclass" value="<%= Server.HtmlEncode("" & aRs("selectclass").Value) %>" /></td></tr>
<tr><td>备注</td><td><input type="text" name="remark" value="<%= Server.HtmlEncode("" & aRs("remark").Value) %>" /></td></tr>
<tr><td></td><td><input type="submit" value="保存" /> <a href="user_Friend_editaddress.aspx?Id=<%= aRs("Id").Value %>&amp;send=Del">删除</a></td></tr>
</table>
</form>
<% End If %>
<table border="1">
<tr><th>姓名</th><th>公司</th><th>电话</th><th>手机</th><th>E-mail</th><th>分组</th><th>操作</th></tr>
<% Dim i As Integer = 0
Do While Not Rs.EOF And i < Rs.PageSize %>
<tr><td><a href="user_Friend_editaddress.aspx?Id=<%= Rs("Id").Value %>"><%= Server.HtmlEncode("" & Rs("friendname").Value) %></a></td><td><%= Server.HtmlEncode("" & Rs("company").Value) %></td><td><%= Server.HtmlEncode("" & Rs("Tel").Value) %></td><td><%= Server.HtmlEncode("" & Rs("mobile").Value) %></td><td><%= Server.HtmlEncode("" & Rs("Email").Value) %></td><td><%= Server.HtmlEncode("" & Rs("selectclass").Value) %></td>
<td><a href="user_Friend_editaddress.aspx?Id=<%= Rs("Id").Value %>">修改</a> <a href="user_Friend_address.aspx?send=Del&amp;Id=<%= Rs("Id").Value %>">删除</a></td></tr>
<% i += 1 : Rs.MoveNext() : Loop %>
</table>
<p>页：<% For p As Integer = 1 To Rs.PageCount %><a href="user_Friend_editaddress.aspx?Id=<%= Request.QueryString("Id") %>&amp;page=<%= p %>"><%= p %></a> <% Next %></p>
</body>
</html>
<% Page_Loaded() %>
