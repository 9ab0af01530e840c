<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_questionlist" %>
<html>
<head><title>留言管理</title></head>
<body>
<p><%= AppFun.Pagination(Rs.PageCount, CInt(AppFun.IsNull(Request("page"), 1)), Rs.RecordCount, Rs.PageSize, "&send=list") %></p>
<form method="post" action="Admin_questionlist.aspx">
<table border="1">
<tr><th></th><th>ID</th><th>主题</th><th>留言人</th><th>会员</th><th>电话</th><th>邮箱</th><th>内容</th><th>回复</th><th>审核</th><th>置顶</th><th>时间</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("uid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("tel").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("sender_email").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("comment").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("recontent").Value)) %></td>
<td><%= If(AppFun.IsTrue(Rs("pass").Value), "已审", "未审") %></td>
<td><%= If(AppFun.IsTrue(Rs("showye").Value), "是", "否") %></td>
<td><%= Rs("f_datetime").Value %></td>
<td><a href="Admin_questionedit.aspx?id=<%= Rs("id").Value %>">回复/修改</a> | <a href="Admin_questionlist.aspx?send=check&id=<%= Rs("id").Value %>">审核</a> | <a href="Admin_questionlist.aspx?send=del&id=<%= Rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<button type="submit" name="send" value="check">审核选中的留言</button>
<button type="submit" name="send" value="ontop">置顶选中的留言</button>
<button type="submit" name="send" value="del" onclick="return confirm('确定删除？');">删除选中的留言</button>
</form>
</body>
</html>
<% Page_Loaded() %>
