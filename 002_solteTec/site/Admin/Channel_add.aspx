<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Channel_add" %>
<html>
<head><title>添加频道</title></head>
<body>
<form method="post" action="Channel_add.aspx?action=save">
<table>
<tr><td>频道名称</td><td><input type="text" name="c_name" /></td></tr>
<tr><td>频道简称</td><td><input type="text" name="C_sortname" /></td></tr>
<tr><td>频道目录</td><td><input type="text" name="C_dir" /> （网站根目录下的文件夹名）</td></tr>
<tr><td>栏目图片</td><td><input type="text" name="C_itemunit" /></td></tr>
<tr><td>说明</td><td><input type="text" name="C_readme" /></td></tr>
<tr><td>META关键字</td><td><input type="text" name="C_keywords" /></td></tr>
<tr><td>META描述</td><td><input type="text" name="C_description" /></td></tr>
<tr><td>导航</td><td><input type="text" name="nav" value="1" /></td></tr>
<tr><td>类别</td><td><input type="text" name="Syclass" value="0" /></td></tr>
<tr><td>列表显示条数</td><td><input type="text" name="NewsListnum" value="20" /></td></tr>
<tr><td>扩展名</td><td><input type="text" name="FileExt_Item" value="0" /></td></tr>
<tr><td>文件名方式</td><td><input type="text" name="FileNameType" value="0" /></td></tr>
<tr><td>目录结构</td><td><input type="text" name="StructureType" value="0" /></td></tr>
<tr><td>热门点击数</td><td><input type="text" name="HitsOfHot" value="100" /></td></tr>
<tr><td>排序</td><td><input type="text" name="ordernum" value="<%= num %>" /></td></tr>
<tr><td>停用</td><td><input type="checkbox" name="Isdisabled" value="1" /></td></tr>
<tr><td></td><td><input type="submit" value="添加" /> <a href="channel_manage.aspx">频道管理</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
