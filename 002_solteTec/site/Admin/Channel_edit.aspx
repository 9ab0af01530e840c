<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Channel_edit" %>
<html>
<head><title>修改频道</title></head>
<body>
<% If Rs.EOF Then %>
<p>找不到该频道。</p>
<% Else %>
<form method="post" action="Channel_edit.aspx?id=<%= Rs("id").Value %>">
<input type="hidden" name="send" value="ok" />
<table>
<tr><td>频道名称</td><td><input type="text" name="c_name" value="<%= Server.HtmlEncode(Convert.ToString(Rs("c_name").Value)) %>" /></td></tr>
<tr><td>频道简称</td><td><input type="text" name="C_sortname" value="<%= Server.HtmlEncode(Convert.ToString(Rs("C_sortname").Value)) %>" /></td></tr>
<tr><td>频道目录</td><td><%= Server.HtmlEncode(Convert.ToString(Rs("C_dir").Value)) %></td></tr>
<tr><td>栏目图片</td><td><input type="text" name="C_itemunit" value="<%= Server.HtmlEncode(Convert.ToString(Rs("C_itemunit").Value)) %>" /></td></tr>
<tr><td>说明</td><td><input type="text" name="C_readme" value="<%= Server.HtmlEncode(Convert.ToString(Rs("C_readme").Value)) %>" /></td></tr>
<tr><td>META关键字</td><td><input type="text" name="C_keywords" value="<%= Server.HtmlEncode(Convert.ToString(Rs("C_keywords").Value)) %>" /></td></tr>
<tr><td>META描述</td><td><input type="text" name="C_description" value="<%= Server.HtmlEncode(Convert.ToString(Rs("C_description").Value)) %>" /></td></tr>
<tr><td>导航</td><td><input type="text" name="nav" value="<%= Server.HtmlEncode(Convert.ToString(Rs("nav").Value)) %>" /></td></tr>
<tr><td>类别</td><td><input type="text" name="Syclass" value="<%= Rs("Syclass").Value %>" /></td></tr>
<tr><td>列表显示条数</td><td><input type="text" name="NewsListnum" value="<%= Rs("NewsListnum").Value %>" /></td></tr>
<tr><td>扩展名</td><td><input type="text" name="FileExt_Item" value="<%= Server.HtmlEncode(Convert.ToString(Rs("FileExt_Item").Value)) %>" /></td></tr>
<tr><td>文件名方式</td><td><input type="text" name="FileNameType" value="<%= Server.HtmlEncode(Convert.ToString(Rs("FileNameType").Value)) %>" /></td></tr>
<tr><td>目录结构</td><td><input type="text" name="StructureType" value="<%= Server.HtmlEncode(Convert.ToString(Rs("StructureType").Value)) %>" /></td></tr>
<tr><td>热门点击数</td><td><input type="text" name="HitsOfHot" value="<%= Rs("HitsOfHot").Value %>" /></td></tr>
<tr><td>排序</td><td><input type="text" name="ordernum" value="<%= Rs("ordernum").Value %>" /></td></tr>
<tr><td>停用</td><td><input type="checkbox" name="Isdisabled" value="1" <%= If(AppFun.IsTrue(Rs("Isdisabled").Value), "checked", "") %> /></td></tr>
<tr><td></td><td><input type="submit" value="保存" /> <a href="channel_manage.aspx">频道管理</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
