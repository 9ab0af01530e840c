<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_smallClassadd" %>
<html>
<head><title>添加二级分类</title></head>
<body>
<form method="post" action="Admin_Classaction.aspx?action=S_add">
<table>
<tr><td>一级分类</td><td><select name="PSC_bigid"><%= AppFun.GetBigClassOptions(AppFun.IsNull(Request.QueryString("id"), -1)) %></select></td></tr>
<tr><td>名称</td><td><input type="text" name="PSC_name" /></td></tr>
<tr><td>排序</td><td><input type="text" name="PSC_reorder" value="<%= num %>" /></td></tr>
<tr><td>列表模板</td><td><input type="text" name="PSC_templet" /> （如 sort.html）</td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
