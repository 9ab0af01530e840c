<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Classad_hotad" %>
<html>
<head><title>热门分类广告</title></head>
<body>
<p><a href="Classad_list.aspx">全部广告</a> | <a href="Classad_nopass.aspx">未审核</a> | <a href="Classad_shouye.aspx">首页广告</a> | <a href="Classad_fufeiad.aspx">付费广告</a> | <a href="Classad_gudingad.aspx">固顶广告</a> | <a href="Classad_hotad.aspx">热门广告</a> | <a href="Classad_add.aspx">发布广告</a> | <a href="Classad_type.aspx">类别管理</a> | <a href="Classad_fixtype.aspx">合并类别</a> | <a href="Classad_MakeHtml.aspx">生成静态页</a></p>
<form method="post" action="Classad_hotad.aspx">
关键字 <input type="text" name="keyword" /> <input type="submit" value="搜索" />
类别：<% Do While Not Rs_Lei.EOF %><a href="Classad_hotad.aspx?type=<%= Server.UrlEncode(Convert.ToString(Rs_Lei("name").Value)) %>"><%= Server.HtmlEncode(Convert.ToString(Rs_Lei("name").Value)) %></a> <% Rs_Lei.MoveNext : Loop %>
</form>
<p><%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form method="post" action="Classad_hotad.aspx?action=del&type=<%= Server.UrlEncode(Convert.ToString(Request("type"))) %>">
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>类别</th><th>联系人</th><th>电话</th><th>审核</th><th>首页</th><th>固顶</th><th>热门</th><th>费用</th><th>到期</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="adid" value="<%= Rs("adid").Value %>" /></td>
<td><%= Rs("adid").Value %></td>
<td><%= Convert.ToString(Rs("title").Value) %></td>
<td><%= Convert.ToString(Rs("type").Value) %></td>
<td><%= Convert.ToString(Rs("username").Value) %></td>
<td><%= Convert.ToString(Rs("tel").Value) %></td>
<td><%= If(AppFun.IsNull(Rs("mark").Value, 0) = 1, "已审核", "未审核") %></td>
<td><%= Rs("shouye").Value %></td>
<td><%= Rs("ontop").Value %></td>
<td><%= Rs("hot").Value %></td>
<td><%= Rs("money").Value %></td>
<td><%= Rs("stop").Value %></td>
<td><a href="Classad_edit.aspx?id=<%= Rs("adid").Value %>">修改</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="删除所选" onclick="this.form.action='Classad_del.aspx?action=del';return confirm('删除所选广告？');" />
<input type="submit" value="审核所选" onclick="this.form.action='Classad_del.aspx?action=audit';" />
</form>
</body>
</html>
<% Page_Loaded() %>
