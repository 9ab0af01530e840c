<%@ Page Language="VB" Inherits="solteTec.Admin_Links_add" %>
<html>
<head><title>添加友情链接</title></head>
<body>
<form method="post" action="Links_set.aspx?action=Link_add">
<table>
<tr><td>网站名称</td><td><input type="text" name="l_name" /></td></tr>
<tr><td>网址</td><td><input type="text" name="L_url" value="http://" /></td></tr>
<tr><td>类别</td><td><select name="L_type"><option value="1">展会合作</option><option value="2">媒体联盟</option><option value="3">合作伙伴</option><option value="4">知名厂家</option><option value="5" selected>其它链接</option><option value="6">合作社区</option></select></td></tr>
<tr><td>形式</td><td><select name="L_tw"><option value="0">文字</option><option value="1">LOGO</option></select></td></tr>
<tr><td>LOGO 地址</td><td><input type="text" name="L_pic" /></td></tr>
<tr><td>审核</td><td><select name="L_unit"><option value="1">已审</option><option value="0">未审</option></select></td></tr>
<tr><td>排序</td><td><input type="text" name="L_order" value="0" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /> <a href="Links_manger.aspx">返回</a></td></tr>
</table>
</form>
</body>
</html>
