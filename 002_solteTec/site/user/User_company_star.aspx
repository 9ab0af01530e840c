<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_company_star" %>
<html>
<head><title>企业之星</title></head>
<body>
<p>公司：<%= Server.HtmlEncode("" & Rs("C_name").Value) %>　状态：<% WriteVerifyState() %></p>
<p><% WriteStarImage() %></p>
<form name="star" method="post" action="User_company_star.aspx">
<input type="hidden" name="send" value="mod" />
<table>
<tr><td>姓名</td><td><input type="text" name="name" value="<% If Not rsstar.EOF Then %><%= Server.HtmlEncode("" & rsstar("star_name").Value) %><% End If %>" /></td></tr>
<tr><td>职务</td><td><input type="text" name="post" value="<% If Not rsstar.EOF Then %><%= Server.HtmlEncode("" & rsstar("star_post").Value) %><% End If %>" /></td></tr>
<tr><td>照片</td><td><input type="text" name="picture" value="<% If Not rsstar.EOF Then %><%= Server.HtmlEncode("" & rsstar("star_pic").Value) %><% End If %>" />（company/star/ 下的文件名）</td></tr>
<tr><td>简介</td><td><textarea name="content" rows="6" cols="50"><% If Not rsstar.EOF Then %><%= Server.HtmlEncode("" & rsstar("star_intro").Value) %><% End If %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
