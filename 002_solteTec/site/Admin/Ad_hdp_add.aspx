<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Ad_hdp_add" %>
<html>
<head><title>首页幻灯片</title></head>
<body>
<form method="post" action="Ad_hdp_add.aspx?action=delall">
<table border="1">
<tr><th></th><th>ID</th><th>备注</th><th>图片</th><th>调用代码</th><th>操作</th></tr>
<% Do While Not Rs.EOF %>
<tr>
<td><input type="checkbox" name="id" value="<%= Rs("id").Value %>" /></td>
<td><%= Rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("beizhu").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(Rs("picurl01").Value)) %> …</td>
<td><%= Server.HtmlEncode("<iframe src=""" & AppConst.SiteUrl & "/AD/Flashad.aspx?id=" & Rs("id").Value & """></iframe>") %></td>
<td><a href="Ad_hdp_edit.aspx?id=<%= Rs("id").Value %>">修改</a> | <a href="Ad_hdp_add.aspx?action=del&id=<%= Rs("id").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% Rs.MoveNext : Loop %>
</table>
<input type="submit" value="删除选中的幻灯片" onclick="return confirm('确定删除？');" />
</form>
<h3>添加一组幻灯片</h3>
<form method="post" action="Ad_hdp_add.aspx?action=save">
<table>
<tr><th></th><th>图片地址</th><th>链接地址</th><th>文字说明</th></tr>
<% For n As Integer = 1 To 5 %>
<tr><td>0<%= n %></td><td><input type="text" name="picurl0<%= n %>" /></td><td><input type="text" name="httpurl0<%= n %>" value="http://" /></td><td><input type="text" name="shuomin0<%= n %>" /></td></tr>
<% Next %>
<tr><td>备注</td><td colspan="3"><input type="text" name="beizhu" /> （如“B2B首页”）</td></tr>
<tr><td></td><td colspan="3"><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
