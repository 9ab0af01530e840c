<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_adv_keyword" %>
<html>
<head><title>关键字广告</title></head>
<body>
<p>栏目：<a href="Admin_adv_keyword.aspx?menuid=1&typeid=<%= typeid %>">商业机会</a> | <a href="Admin_adv_keyword.aspx?menuid=2&typeid=<%= typeid %>">产品大全</a> | <a href="Admin_adv_keyword.aspx?menuid=3&typeid=<%= typeid %>">企业大全</a>
 —— 广告形式：<a href="Admin_adv_keyword.aspx?menuid=<%= menuid %>&typeid=1">Banner横幅</a> | <a href="Admin_adv_keyword.aspx?menuid=<%= menuid %>&typeid=2">擎天柱</a></p>
<p>当前：<%= menuname %> <%= adsortname %></p>
<form method="get" action="Admin_adv_keyword.aspx">
<input type="hidden" name="menuid" value="<%= menuid %>" /><input type="hidden" name="typeid" value="<%= typeid %>" />
关键字 <input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(Request("keyword"))) %>" /> <input type="submit" value="查找" />
</form>
<p><%= AppFun.Pagination(rs, CInt(LngPage)) %></p>
<table border="1">
<tr><th>ID</th><th>关键字</th><th>会员</th><th>图片</th><th>链接</th><th>积分/30天</th><th>开始</th><th>到期</th><th>状态</th><th>操作</th></tr>
<% For i As Integer = 1 To rs.PageSize
     If rs.EOF Then Exit For %>
<tr>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("keyword").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("Userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("pic").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("weburl").Value)) %></td>
<td><%= rs("jifeng").Value %></td>
<td><%= rs("datatimeT").Value %></td>
<td><%= rs("datatimeD").Value %></td>
<td><%= If(AppFun.IsTrue(rs("unit").Value), "已审核", "未审核") %></td>
<td><a href="Admin_adv_keywordedit.aspx?menuid=<%= menuid %>&typeid=<%= typeid %>&id=<%= rs("id").Value %>">修改</a>
<% If Not AppFun.IsTrue(rs("unit").Value) Then %> | <a href="Admin_adv_keyword.aspx?action=ok&menuid=<%= menuid %>&typeid=<%= typeid %>&id=<%= rs("id").Value %>">审核</a><% End If %>
 | <a href="Admin_adv_keyword.aspx?action=del&menuid=<%= menuid %>&typeid=<%= typeid %>&id=<%= rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rs.MoveNext
   Next %>
</table>
<h3>添加关键字广告</h3>
<form method="post" action="Admin_adv_keyword.aspx?action=add&menuid=<%= menuid %>&typeid=<%= typeid %>">
<table>
<tr><td>关键字</td><td><input type="text" name="keyword1" /></td></tr>
<tr><td>会员名</td><td><input type="text" name="userid" /></td></tr>
<tr><td>图片</td><td><input type="text" name="pic" /></td></tr>
<tr><td>链接地址</td><td><input type="text" name="weburl" value="http://" /></td></tr>
<tr><td>投放天数</td><td><input type="text" name="datatimed" value="30" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
