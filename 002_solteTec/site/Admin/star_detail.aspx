<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_star_detail" %>
<html>
<head><title>明星企业</title></head>
<body>
<% If rs.EOF Then %>
<p>该明星企业不存在</p>
<% Else %>
<form method="post" action="star_detail.aspx?id=<%= rs("star_id").Value %>">
<input type="hidden" name="send" value="<%= rs("star_id").Value %>" />
<table border="1">
<tr><td>会员</td><td><%= Server.HtmlEncode(Convert.ToString(rs("star_userid").Value)) %></td></tr>
<tr><td>姓名</td><td><input type="text" name="name" value="<%= Server.HtmlEncode(Convert.ToString(rs("star_name").Value)) %>" /></td></tr>
<tr><td>职务</td><td><input type="text" name="post" value="<%= Server.HtmlEncode(Convert.ToString(rs("star_post").Value)) %>" /></td></tr>
<tr><td>照片</td><td><input type="text" name="picture" value="<%= Server.HtmlEncode(Convert.ToString(rs("star_pic").Value)) %>" /></td></tr>
<tr><td>介绍</td><td><textarea name="content" rows="6" cols="60"><%= Server.HtmlEncode(Convert.ToString(rs("star_intro").Value)) %></textarea></td></tr>
<tr><td>审核</td><td><input type="radio" name="pass" value="1" <%= If(AppFun.IsNull(rs("star_pass").Value, 0) = 1, "checked", "") %> />已审 <input type="radio" name="pass" value="0" <%= If(AppFun.IsNull(rs("star_pass").Value, 0) = 1, "", "checked") %> />未审</td></tr>
</table>
<input type="submit" value="保存" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
