<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_honor_add" %>
<html>
<head><title>添加证书</title></head>
<body>
<form name="honor" method="post" action="user_honor_add.aspx">
<input type="hidden" name="send" value="isok" />
<table>
<tr><td>证书名称</td><td><input type="text" name="h_name" /></td></tr>
<tr><td>发证机构</td><td><input type="text" name="h_setup" /></td></tr>
<tr><td>生效日期</td><td><input type="text" name="h_starttime" /></td></tr>
<tr><td>截止日期</td><td><input type="text" name="h_endtime" /></td></tr>
<tr><td>图片</td><td><input type="text" name="h_Pic" id="h_Pic" /> <input type="hidden" name="h_smallPic" id="h_smallPic" /><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=h_Pic&amp;imgsmall=h_smallPic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
