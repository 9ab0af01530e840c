<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_MakeHtml" %>
<html>
<head><title>生成<%= C_sortname %></title></head>
<body>
<p><a href="Article_make_index.aspx?channelid=<%= channelid %>">生成频道首页</a>
 | <a href="Admin_MakeHtml.aspx?action=21&channel=<%= channel_dir %>&channeltype=<%= Channeltype %>">生成全部栏目页</a>
 | <a href="Admin_MakeHtml.aspx?action=23&channel=<%= channel_dir %>&channeltype=<%= Channeltype %>">生成全部<%= C_sortname %>页</a>
 | <a href="Admin_MakeHtml.aspx?action=25&channel=<%= channel_dir %>&channeltype=<%= Channeltype %>">只生成未生成的</a>
 | <a href="Admin_MakeHtml.aspx?action=0">生成进度</a></p>
<form method="get" action="Article_MakeHtml.aspx">
<input type="hidden" name="channelid" value="<%= channelid %>" />
关键字 <input type="text" name="K" value="<%= Server.HtmlEncode(Convert.ToString(Request.QueryString("K"))) %>" />
栏目 <select name="C"><option value="0">全部栏目</option><%= AppFun.GetChannelBigClassOptions(Channeltype, channelid) %></select>
<input type="submit" value="搜索" />
</form>
<p><%= passedname %> <%= AppFun.Pagination(Rs, AppFun.IsNull(Request("page"), 1)) %></p>
<form method="post" action="Admin_MakeHtml.aspx?action=24&channel=<%= channel_dir %>&channeltype=<%= Channeltype %>">
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>栏目</th><th>静态页</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td title="<%= Server.HtmlEncode(GetCoNewsTitle()) %>"><%= Server.HtmlEncode(Convert.ToString(Rs("Title").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("ClassName").Value)) %></td>
<td><a href="../<%= channel_dir %>/<%= MakeHtml.GetDetailHtml(Rs("id").Value) %>" target="_blank"><%= MakeHtml.GetDetailHtml(Rs("id").Value) %></a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
<input type="submit" value="生成选中的<%= C_sortname %>" />
</form>
</body>
</html>
<% Page_Loaded() %>
