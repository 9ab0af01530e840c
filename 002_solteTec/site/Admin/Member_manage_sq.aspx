<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_manage_sq" %>
<html>
<head><title>会员升级申请</title></head>
<body>
<p><%= AppFun.Pagination(rs, CInt(LngPage)) %></p>
<form method="get" action="Member_manage_sq.aspx">
<table border="1">
<tr><th></th><th>ID</th><th>会员</th><th>姓名</th><th>性别</th><th>公司</th><th>职务</th><th>电话</th><th>手机</th><th>邮件</th><th>申请级别</th><th>操作</th></tr>
<% For i As Integer = 1 To rs.PageSize
     If rs.EOF Then Exit For
     Dim mid = GetMemberId() %>
<tr>
<td><input type="checkbox" name="id" value="<%= rs("id").Value %>" /></td>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_sex").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_company").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_job").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_tel").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_mobile").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_email").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_type").Value)) %></td>
<td><% If Not AppFun.IsNull(mid) Then %><a href="Member_manage_set.aspx?id=<%= mid %>">设置级别</a><% End If %> | <a href="Member_manage_sq.aspx?id=<%= rs("id").Value %>" onclick="return confirm('删除该申请？');">删除</a></td>
</tr>
<% rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除所选" onclick="return confirm('删除所选申请？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
