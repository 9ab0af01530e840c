<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_Classadd" %>
<html>
<head><title>添加一级分类</title></head>
<body>
<form method="post" action="Admin_Classaction.aspx?action=B_add">
<table>
<tr><td>名称</td><td><input type="text" name="PBC_name" /></td></tr>
<tr><td>排序</td><td><input type="text" name="PBC_reorder" value="<%= num %>" /></td></tr>
<tr><td>列表模板</td><td><input type="text" name="PBC_templet" /> （<%= AppConst.MBPath %>/频道/ 下的文件名，如 list.html）</td></tr>
<tr><td></td><td><input type="submit" value="添加" /> <a href="Admin_Classlist.aspx">返回</a></td></tr>
</table>
</form>
</body>
</html>
