<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_votestep1" %>
<html>
<head><title>新建投票</title></head>
<body>
<form method="get" action="Admin_votestep1.aspx">
第一步：选项个数 <input type="text" name="count" size="4" value="<%= count %>" /> <input type="submit" value="下一步" />
</form>
<form method="post" action="Admin_votestep1.aspx?action=save">
<input type="hidden" name="count" value="<%= count %>" />
<table>
<tr><td>第二步：投票标题</td><td><input type="text" name="title" size="50" /></td></tr>
<tr><td>类型</td><td><select name="style"><option value="radio">单选</option><option value="checkbox">多选</option></select></td></tr>
<tr><td>状态</td><td><select name="kg"><option value="0">开放</option><option value="1">关闭</option></select></td></tr>
<tr><td>截止日期</td><td><input type="text" name="overtime" /> （如 2030-12-31，留空为不限）</td></tr>
<% For n As Integer = 1 To Val(count) %>
<tr><td>选项 <%= n %></td><td><input type="text" name="xg" /> 颜色 <input type="text" name="color" size="8" value="#FF0000" /></td></tr>
<% Next %>
<tr><td></td><td><input type="submit" value="保存" /> <a href="Admin_votelist.aspx">返回</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
