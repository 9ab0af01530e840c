<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_honor_edit" %>
<html>
<head><title>修改证书</title></head>
<body>
<% If Not rse.EOF Then %>
<form name="honor" method="post" action="user_honor_edit.aspx?id=<%= rse("id").Value %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="id" value="<%= rse("id").Value %>" />
<table>
<tr><td>证书名称</td><td><input type="text" name="h_name" value="<%= Server.HtmlEncode("" & rse("h_name").Value) %>" /></td></tr>
<tr><td>发证机构</td><td><input type="text" name="h_setup" value="<%= Server.HtmlEncode("" & rse("h_setup").Value) %>" /></td></tr>
<tr><td>生效日期</td><td><input type="text" name="h_starttime" value="<%= Server.HtmlEncode("" & rse("h_starttime").Value) %>" /></td></tr>
<tr><td>截止日期</td><td><input type="text" name="h_endtime" value="<%= Server.HtmlEncode("" & rse("h_endtime").Value) %>" /></td></tr>
<tr><td>图片</td><td><input type="text" name="h_Pic" id="h_Pic" value="<%= Server.HtmlEncode("" & rse("h_Pic").Value) %>" /> <input type="hidden" name="h_smallPic" id="h_smallPic" /><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=h_Pic&amp;imgsmall=h_smallPic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td></td><td><input type="submit" value="保存" /></td></tr>
</table>
</form>
<% Else %>
<p>找不到该证书。</p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
