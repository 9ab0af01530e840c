<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Job_works_list" %>
<html>
<head><title>招聘管理</title></head>
<body>
<form method="get" action="Job_works_list.aspx">
关键字 <input type="text" name="key" value="<%= Server.HtmlEncode(Convert.ToString(key)) %>" /> <input type="submit" value="查找" />（会员名、公司名）
</form>
<p><%= If(Rs.EOF, "", AppFun.Pagination(Rs.PageCount, CInt(AppFun.IsNull(Request("page"), 1)), Rs.RecordCount, Rs.PageSize, "&key=" & HttpUtility.UrlEncode(Convert.ToString(key)))) %></p>
<table border="1">
<tr><th>ID</th><th>会员</th><th>公司</th><th>职位</th><th>工作地点</th><th>人数</th><th>待遇</th><th>发布时间</th><th>点击</th><th>操作</th></tr>
<% For i As Integer = 1 To Rs.PageSize
     If Rs.EOF Then Exit For %>
<tr>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("uname").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("cname").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("job").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("gzdd").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("zpnum").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("moneys").Value)) %></td>
<td><%= Rs("idate").Value %></td>
<td><%= Rs("click").Value %></td>
<td><a href="Job_works_list.aspx?del=<%= HttpUtility.UrlEncode(Convert.ToString(Rs("uname").Value)) %>&key=<%= HttpUtility.UrlEncode(Convert.ToString(key)) %>" onclick="return confirm('确定删除该会员的招聘信息？');">删除</a></td>
</tr>
<% Rs.MoveNext
   Next %>
</table>
</body>
</html>
<% Page_Loaded() %>
