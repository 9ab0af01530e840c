<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_votemodify" %>
<html>
<head><title>修改投票</title></head>
<body>
<form method="post" action="Admin_votemodify.aspx?action=save&id=<%= Server.HtmlEncode(Convert.ToString(Request("id"))) %>">
<input type="hidden" name="classid" value="<%= Server.HtmlEncode(Convert.ToString(Request("id"))) %>" />
<table>
<tr><td>投票标题</td><td><input type="text" name="Title" size="50" value="<%= Server.HtmlEncode(Convert.ToString(sTitle)) %>" /></td></tr>
<tr><td>类型</td><td><select name="style"><option value="radio">单选</option><option value="checkbox"<%= If(Convert.ToString(style) = "checkbox", " selected", "") %>>多选</option></select></td></tr>
<tr><td>状态</td><td><select name="kg"><option value="0">开放</option><option value="1"<%= If(AppFun.IsTrue(kg), " selected", "") %>>关闭</option></select></td></tr>
<tr><td>截止日期</td><td><input type="text" name="overtime" value="<%= overtime %>" /></td></tr>
<% Dim n As Integer = 0
   Do While Not Rs.EOF
     n = n + 1 %>
<tr><td>选项 <%= n %><input type="hidden" name="yc" value="<%= Rs("id").Value %>" /></td><td><input type="text" name="vote" value="<%= Server.HtmlEncode(Convert.ToString(Rs("vote").Value)) %>" /> 颜色 <input type="text" name="color" size="8" value="<%= Server.HtmlEncode(Convert.ToString(Rs("color").Value)) %>" /> 票数 <%= Rs("count").Value %>（清空选项即删除）</td></tr>
<% Rs.MoveNext : Loop %>
<% For k As Integer = 1 To 3 %>
<tr><td>新选项</td><td><input type="text" name="vote" /> 颜色 <input type="text" name="color" size="8" value="#FF0000" /></td></tr>
<% Next %>
<tr><td></td><td><input type="submit" value="修改" /> <a href="Admin_votelist.aspx">返回</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
