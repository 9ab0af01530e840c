<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Company_star" %>
<html>
<head><title>明星企业管理</title></head>
<body>
<p><a href="Company_star.aspx">全部</a> | <a href="Company_star.aspx?tj=1">已审</a> | <a href="Company_star.aspx?tj=0">未审</a>　<%= tjtype %></p>
<form method="post" action="Company_star.aspx">
企业名称 <input type="text" name="keyword" /> <input type="submit" value="搜索" />
</form>
<p><%= AppFun.Pagination(rs, CInt(LngPage)) %></p>
<form method="post" action="Company_star.aspx?tj=<%= Server.UrlEncode(Convert.ToString(Request("tj"))) %>">
<table border="1">
<tr><th></th><th>企业</th><th>会员</th><th>明星</th><th>职务</th><th>审核</th><th>操作</th></tr>
<% For i As Integer = 1 To rs.PageSize
     If rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="nid" value="<%= rs("star_id").Value %>" /></td>
<td><a href="<%= GetCompanyUrl() %>" target="_blank"><%= Server.HtmlEncode(Convert.ToString(rs("C_Name").Value)) %></a></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("C_Userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("star_name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("star_post").Value)) %></td>
<td><%= If(AppFun.IsNull(rs("star_pass").Value, 0) = 1, "已审", "未审") %></td>
<td><a href="star_detail.aspx?id=<%= rs("star_id").Value %>">修改</a> | <a href="Company_star.aspx?id=<%= rs("id").Value %>&tj=<%= Server.UrlEncode(Convert.ToString(Request("tj"))) %>" onclick="return confirm('删除该企业及其会员的全部资料？');">删除企业帐号</a></td>
</tr>
<% rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除所选明星" onclick="return confirm('删除所选明星企业？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
