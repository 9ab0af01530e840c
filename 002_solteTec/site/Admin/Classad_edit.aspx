<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Classad_edit" %>
<html>
<head><title>修改分类广告</title></head>
<body>
<p><a href="Classad_list.aspx">全部广告</a> | <a href="Classad_nopass.aspx">未审核</a> | <a href="Classad_add.aspx">发布广告</a> | <a href="Classad_type.aspx">类别管理</a> | <a href="Classad_fixtype.aspx">合并类别</a></p>
<% If Rs.EOF Then %>
<p>该广告不存在</p>
<% Else %>
<form method="post" action="Classad_edit.aspx?id=<%= Rs("adid").Value %>">
<table border="1">
<tr><td>类别</td><td><select name="dlei"><% Dim ct = DBMS.Execute("select name from Asean_classadtype order by indexid,id")
Do While Not ct.EOF %><option value="<%= Server.HtmlEncode(Convert.ToString(ct("name").Value)) %>" <%= If(Convert.ToString(ct("name").Value) = Convert.ToString(Rs("type").Value), "selected", "") %>><%= Server.HtmlEncode(Convert.ToString(ct("name").Value)) %></option><% ct.MoveNext : Loop : ct.Close() %></select></td></tr>
<tr><td>标题</td><td><input type="text" name="dtitle" size="60" value="<%= Rs("title").Value %>" /></td></tr>
<tr><td>标题颜色</td><td><input type="text" name="dcolor" value="<%= Rs("color").Value %>" /> 背景色 <input type="text" name="dbgcolor1" value="<%= Rs("bgcolor1").Value %>" /> 粗体 <select name="dcu"><option value="0">否</option><option value="1" <%= If(Convert.ToString(Rs("cu").Value) = "1", "selected", "") %>>是</option></select></td></tr>
<tr><td>图片</td><td><select name="dispic"><option value="no">无图</option><option value="yes" <%= If(Convert.ToString(Rs("ispic").Value) = "yes", "selected", "") %>>有图</option></select> <input type="text" name="dpic" value="<%= Rs("pic").Value %>" /></td></tr>
<tr><td>内容</td><td><textarea name="dtext" rows="6" cols="60"><%= Rs("text").Value %></textarea></td></tr>
<tr><td>联系人</td><td><input type="text" name="dusername" value="<%= Rs("username").Value %>" /></td></tr>
<tr><td>证件号</td><td><input type="text" name="dcardid" value="<%= Rs("cardid").Value %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="dtel" value="<%= Rs("tel").Value %>" /></td></tr>
<tr><td>到期</td><td><input type="text" name="dstop" value="<%= Rs("stop").Value %>" /></td></tr>
<tr><td>网址</td><td><input type="text" name="durl" value="<%= Rs("url").Value %>" /></td></tr>
<tr><td>固顶</td><td><select name="dtop"><option value="0">否</option><option value="1" <%= If(Convert.ToString(Rs("ontop").Value) = "1", "selected", "") %>>是</option></select> 首页 <select name="dshouye"><option value="0">否</option><option value="1" <%= If(Convert.ToString(Rs("shouye").Value) = "1", "selected", "") %>>是</option></select> 热门 <select name="dhot"><option value="0">否</option><option value="1" <%= If(Convert.ToString(Rs("hot").Value) = "1", "selected", "") %>>是</option></select></td></tr>
<tr><td>信息费用</td><td><input type="text" name="dmoney" value="<%= Rs("money").Value %>" /></td></tr>
<tr><td>审核</td><td><select name="dmark"><option value="0">未审核</option><option value="1" <%= If(Convert.ToString(Rs("mark").Value) = "1", "selected", "") %>>已审核</option></select></td></tr>
</table>
<input type="submit" value="保存" />
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
