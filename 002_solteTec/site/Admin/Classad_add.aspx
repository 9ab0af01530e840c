<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Classad_add" %>
<html>
<head><title>发布分类广告</title></head>
<body>
<p><a href="Classad_list.aspx">全部广告</a> | <a href="Classad_nopass.aspx">未审核</a> | <a href="Classad_add.aspx">发布广告</a> | <a href="Classad_type.aspx">类别管理</a> | <a href="Classad_fixtype.aspx">合并类别</a></p>
<form method="post" action="Classad_add.aspx">
<input type="hidden" name="action" value="add" />
<table border="1">
<tr><td>类别</td><td><select name="dlei"><% Dim ct = DBMS.Execute("select name from Asean_classadtype order by indexid,id")
Do While Not ct.EOF %><option value="<%= Server.HtmlEncode(Convert.ToString(ct("name").Value)) %>" ><%= Server.HtmlEncode(Convert.ToString(ct("name").Value)) %></option><% ct.MoveNext : Loop : ct.Close() %></select></td></tr>
<tr><td>标题</td><td><input type="text" name="dtitle" size="60" /></td></tr>
<tr><td>标题颜色</td><td><input type="text" name="dcolor" value="#000000" /> 背景色 <input type="text" name="dbgcolor1" value="#FFFFFF" /> 粗体 <select name="dcu"><option value="0">否</option><option value="1">是</option></select></td></tr>
<tr><td>图片</td><td><select name="dispic"><option value="no">无图</option><option value="yes">有图</option></select> <input type="text" name="dpic" value="http://" /></td></tr>
<tr><td>内容</td><td><textarea name="dtext" rows="6" cols="60"></textarea></td></tr>
<tr><td>联系人</td><td><input type="text" name="dusername" /></td></tr>
<tr><td>证件号</td><td><input type="text" name="dcardid" /></td></tr>
<tr><td>电话</td><td><input type="text" name="dtel" /></td></tr>
<tr><td>有效期（天）</td><td><input type="text" name="dstop" value="30" /></td></tr>
<tr><td>网址</td><td><input type="text" name="durl" /></td></tr>
<tr><td>固顶</td><td><select name="dtop"><option value="0">否</option><option value="1">是</option></select> 首页 <select name="dshouye"><option value="0">否</option><option value="1">是</option></select> 热门 <select name="dhot"><option value="0">否</option><option value="1">是</option></select></td></tr>
<tr><td>信息费用</td><td><input type="text" name="dmoney" value="0" /></td></tr>
</table>
<input type="submit" value="发布" />
</form>
</body>
</html>
<% Page_Loaded() %>
