<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_register2" %>
<html>
<head><title>求职简历 第二步：工作经历与技能</title></head>
<body>
<p><a href="main.aspx">个人求职中心</a></p>
<form method="post" action="register2.aspx<% If modify Then %>?modify=true<% End If %>">
<table border="1">
<tr><td>工作年限</td><td><input type="text" name="gznum" value="<%= Server.HtmlEncode("" & rs("gznum").Value) %>" /></td></tr>
<tr><td>工作经历</td><td><textarea name="gzjl" cols="50" rows="5"><%= Server.HtmlEncode("" & rs("gzjl").Value) %></textarea></td></tr>
<tr><td>第一外语</td><td><input type="text" name="language" value="<%= Server.HtmlEncode("" & rs("language").Value) %>" /> 水平 <input type="text" name="lanlevel" value="<%= Server.HtmlEncode("" & rs("lanlevel").Value) %>" /></td></tr>
<tr><td>第二外语</td><td><input type="text" name="languages" value="<%= Server.HtmlEncode("" & rs("languages").Value) %>" /> 水平 <input type="text" name="lanlevels" value="<%= Server.HtmlEncode("" & rs("lanlevels").Value) %>" /></td></tr>
<tr><td>普通话</td><td><input type="text" name="pthua" value="<%= Server.HtmlEncode("" & rs("pthua").Value) %>" /></td></tr>
<tr><td>人才类别</td><td><input type="text" name="rctype" value="<%= Server.HtmlEncode("" & rs("rctype").Value) %>" /></td></tr>
<tr><td>计算机水平</td><td><input type="text" name="computer" value="<%= Server.HtmlEncode("" & rs("computer").Value) %>" /></td></tr>
<tr><td>其他特长</td><td><textarea name="othertc" cols="50" rows="3"><%= Server.HtmlEncode("" & rs("othertc").Value) %></textarea></td></tr>
<tr><td>职业目标</td><td><textarea name="mubiao" cols="50" rows="3"><%= Server.HtmlEncode("" & rs("mubiao").Value) %></textarea></td></tr>
</table>
<input type="submit" value="下一步" />
</form>
</body>
</html>
<% Page_Loaded() %>
