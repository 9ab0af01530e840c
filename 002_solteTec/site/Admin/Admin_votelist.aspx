<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_votelist" %>
<html>
<head><title>投票管理</title></head>
<body>
<p><a href="Admin_votestep1.aspx">新建投票</a></p>
<p><%= AppFun.Pagination(Rs.PageCount, CInt(AppFun.IsNull(Request("page"), 1)), Rs.RecordCount, Rs.PageSize, "&id=list") %></p>
<table border="1">
<tr><th>ID</th><th>标题</th><th>类型</th><th>状态</th><th>截止日期</th><th>创建时间</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %></td>
<td><%= If(Convert.ToString(Rs("style").Value) = "checkbox", "多选", "单选") %></td>
<td><%= If(AppFun.IsTrue(Rs("kg").Value), "关闭", "开放") %></td>
<td><%= Rs("overtime").Value %></td>
<td><%= Rs("time").Value %></td>
<td><a href="Admin_votemodify.aspx?id=<%= Rs("id").Value %>">修改</a> | <a href="Admin_votecode.aspx?id=<%= Rs("id").Value %>">调用代码</a> | <a href="Admin_votelist.aspx?id=del&classid=<%= Rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
</body>
</html>
<% Page_Loaded() %>
