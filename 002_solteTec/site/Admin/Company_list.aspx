<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Company_list" %>
<html>
<head><title>企业管理</title></head>
<body>
<p><a href="Company_list.aspx?tj=0">全部企业</a> | <a href="Company_list.aspx?tj=1">网站首页推荐</a> | <a href="Company_list.aspx?tj=2">人才频道推荐</a> | <a href="Company_list.aspx?tj=4">商机频道推荐</a> | <a href="Company_list.aspx?tj=5">产品频道推荐</a> | <a href="Company_list.aspx?tj=6">企业大全推荐</a> | <a href="Company_list.aspx?tj=7">热门推荐</a> | <a href="Company_star.aspx">明星企业</a>　<%= tjtype %></p>
<p><%= AppFun.Pagination(rs) %></p>
<form method="get" action="Company_list.aspx">
<input type="hidden" name="tj" value="<%= Server.HtmlEncode(Convert.ToString(tj)) %>" />
<table border="1">
<tr><th></th><th>ID</th><th>企业</th><th>会员</th><th>法人</th><th>级别</th><th>推荐属性</th><th>推荐审核</th><th>操作</th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><input type="checkbox" name="id" value="<%= rs("id").Value %>" /></td>
<td><%= rs("id").Value %></td>
<td><a href="<%= GetCompanyUrl() %>" target="_blank"><%= Server.HtmlEncode(Convert.ToString(rs("C_Name").Value)) %></a></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("C_Userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("C_ceo").Value)) %></td>
<td><%= AppFun.GetSeeNewsPurview(AppFun.IsNull(rs("M_Habitus").Value, 0)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("C_unit").Value)) %></td>
<td><% If AppFun.IsNull(rs("C_tjunit").Value, 0) = 1 Then %>已审核 <a href="Company_action.aspx?action=esc&id=<%= rs("id").Value %>&tj=<%= Server.UrlEncode(Convert.ToString(tj)) %>&page=<%= rs.CurrentPage %>">取消推荐</a><% Else %>未审核 <a href="Company_action.aspx?action=tjpass&id=<%= rs("id").Value %>&tj=<%= Server.UrlEncode(Convert.ToString(tj)) %>&page=<%= rs.CurrentPage %>">审核推荐</a><% End If %></td>
<td><a href="Company_edit.aspx?id=<%= rs("id").Value %>">修改</a> | <a href="Company_set.aspx?id=<%= rs("id").Value %>&tj=<%= Server.UrlEncode(Convert.ToString(tj)) %>&page=<%= rs.CurrentPage %>">推荐设置</a> | <a href="Company_list.aspx?tj=<%= Server.UrlEncode(Convert.ToString(tj)) %>&id=<%= rs("id").Value %>" onclick="return confirm('删除该企业及其会员资料？');">删除</a></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
<input type="submit" value="删除所选" onclick="return confirm('删除所选企业及其会员资料？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
