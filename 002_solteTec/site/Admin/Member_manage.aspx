<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_manage" %>
<html>
<head><title>会员管理</title></head>
<body>
<p><a href="Member_manage.aspx?usertype=0">未确认会员</a> | <a href="Member_manage.aspx?usertype=3">免费会员</a> | <a href="Member_manage.aspx?usertype=6"><%= AppFun.GetSeeNewsPurview(6) %></a> | <a href="Member_manage.aspx?usertype=11">金牌供应商</a> | <a href="Member_add.aspx">添加会员</a></p>
<form method="post" action="Member_manage.aspx?usertype=<%= Server.UrlEncode(Convert.ToString(usertype)) %>">
关键字 <input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(Strkeyword)) %>" />
申请类型 <select name="StrM_user"><option value="">全部</option><option value="3">免费会员</option><option value="6"><%= AppFun.GetSeeNewsPurview(6) %></option><option value="11">金牌供应商</option></select>
<input type="submit" value="搜索" />
</form>
<p><%= AppFun.Pagination(rs) %></p>
<form name="list" method="post" action="Member_manage.aspx?usertype=<%= Server.UrlEncode(Convert.ToString(usertype)) %>&send=del">
<table border="1">
<tr><th></th><th>ID</th><th>会员</th><th>公司</th><th>姓名</th><th>电话</th><th>级别</th><th>注册时间</th><th>操作</th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><input type="checkbox" name="id" value="<%= rs("id").Value %>" /></td>
<td><%= rs("id").Value %></td>
<td><a href="<%= GetMemberUrl() %>" title="发布供求信息"><%= Server.HtmlEncode(Convert.ToString(rs("M_Userid").Value)) %></a></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("C_name").Value)) %><div style="display:none"><%= BuildTipString() %></div></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_Name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("M_Tel").Value)) %></td>
<td><%= AppFun.GetSeeNewsPurview(AppFun.IsNull(rs("M_Habitus").Value, 0)) %></td>
<td><%= rs("M_Time").Value %></td>
<td><a href="Member_manage_edit.aspx?id=<%= rs("id").Value %>&usertype=<%= Server.UrlEncode(Convert.ToString(usertype)) %>&Strurl=Member_manage.aspx">修改</a>
 | <a href="Member_manage_set.aspx?id=<%= rs("id").Value %>">级别</a>
 | <a href="Member_manage.aspx?usertype=<%= Server.UrlEncode(Convert.ToString(usertype)) %>&send=pass&id=<%= rs("id").Value %>" onclick="return confirm('密码改为123456？');">重置密码</a>
 | <a href="Member_jifeng.aspx?Adduser=<%= Server.UrlEncode(Convert.ToString(rs("M_Userid").Value)) %>">积分</a>
 | <a href="OpenMyPic.aspx?userid=<%= Server.UrlEncode(Convert.ToString(rs("M_Userid").Value)) %>">图库</a></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
<input type="submit" value="删除" onclick="return confirm('确定删除所选会员及其全部资料？');" />
<input type="submit" value="设为免费会员" onclick="this.form.action='Member_manage.aspx?usertype=<%= Server.UrlEncode(Convert.ToString(usertype)) %>&send=free';" />
<input type="submit" value="设为<%= AppFun.GetSeeNewsPurview(6) %>" onclick="this.form.action='Member_manage.aspx?usertype=<%= Server.UrlEncode(Convert.ToString(usertype)) %>&send=iyn';" />
<input type="submit" value="设为金牌供应商" onclick="this.form.action='Member_manage.aspx?usertype=<%= Server.UrlEncode(Convert.ToString(usertype)) %>&send=gold';" />
</form>
</body>
</html>
<% Page_Loaded() %>
