<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_Manage" %>
<html>
<head><title><%= C_sortname %>管理</title></head>
<body>
<p><a href="Article_add.aspx?channelid=<%= channelid %>">添加<%= C_sortname %></a>
 | <a href="Article_Manage.aspx?channelid=<%= channelid %>">全部</a>
 | <a href="Article_Manage.aspx?channelid=<%= channelid %>&passed=1">已审核</a>
 | <a href="Article_Manage.aspx?channelid=<%= channelid %>&passed=0">未审核</a>
 | <a href="Article_Recyclebin.aspx?channelid=<%= channelid %>">回收站</a>
 | <a href="Article_classmanage.aspx?channelid=<%= channelid %>">栏目管理</a>
 | <a href="Article_uploadfile.aspx?channelid=<%= channelid %>">上传文件</a></p>
<form method="get" action="Article_Manage.aspx">
<input type="hidden" name="channelid" value="<%= channelid %>" />
关键字 <input type="text" name="K" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("K"))) %>" />
栏目 <select name="C"><option value="0">全部栏目</option><%= AppFun.GetChannelBigClassOptions(Channeltype, channelid) %></select>
排序 <select name="Order"><option value="1">按时间</option><option value="2">按点击</option></select>
<input type="submit" value="搜索" />
</form>
<p><%= passedname %> <%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form name="list" method="post" action="Article_action.aspx?action=del&channelid=<%= channelid %>">
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>栏目</th><th>审核</th><th>点击</th><th>属性</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td title="<%= Server.HtmlEncode(GetCoNewsTitle()) %>"><%= Server.HtmlEncode(Convert.ToString(Rs("Title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("ClassName").Value)) %></td>
<td><%= If(AppFun.IsTrue(Rs("Passed").Value), "已审核", "未审核") %></td>
<td><%= Rs("hits").Value %></td>
<td>
<% If AppFun.IsTrue(Rs("Toutiao").Value) Then %><a href="Article_action.aspx?action=Ctoutiao&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">取消头条</a><% Else %><a href="Article_action.aspx?action=toutiao&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">头条</a><% End If %>
<% If AppFun.IsTrue(Rs("Binpai").Value) Then %><a href="Article_action.aspx?action=Cbinpai&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">取消并排</a><% Else %><a href="Article_action.aspx?action=binpai&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">并排</a><% End If %>
<% If AppFun.IsTrue(Rs("Tuijian").Value) Then %><a href="Article_action.aspx?action=Ctuijian&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">取消推荐</a><% Else %><a href="Article_action.aspx?action=tuijian&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">推荐</a><% End If %>
<% If AppFun.IsTrue(Rs("Guding").Value) Then %><a href="Article_action.aspx?action=CGuding&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">取消固定</a><% Else %><a href="Article_action.aspx?action=Guding&id=<%= Rs("id").Value %>&channelid=<%= channelid %>">固定</a><% End If %>
</td>
<td><a href="Article_Edit.aspx?channelid=<%= channelid %>&id=<%= Rs("id").Value %>">修改</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="放入回收站" />
<input type="submit" value="通过审核" onclick="this.form.action='Article_action.aspx?action=passed&channelid=<%= channelid %>';" />
</form>
</body>
</html>
<% Page_Loaded() %>
