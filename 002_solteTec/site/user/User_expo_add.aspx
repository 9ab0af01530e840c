<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.user_User_expo_add" %>
<html>
<head><title>发布展会</title></head>
<body>
<form name="expo" method="post" action="User_expo_add.aspx">
<input type="hidden" name="Send" value="ok" />
<table>
<tr><td>类别</td><td><select name="BigClassID"><option value="0">未分类</option><% Dim bc = DBMS.Execute("select ID,ClassName from Asean_expobigclass order by ordernum,ID")
Do While Not bc.EOF %><option value="<%= bc("ID").Value %>"><%= bc("ClassName").Value %></option><% bc.MoveNext : Loop : bc.Close() %></select><input type="hidden" name="SmlClassid" value="0" /></td></tr>
<tr><td>展会名称</td><td><input type="text" name="Title" /> 颜色 <input type="text" name="Biaoticolor" size="8" /></td></tr>
<tr><td>作者</td><td><input type="text" name="Author" /></td></tr>
<tr><td>来源</td><td><input type="text" name="Source" /></td></tr>
<tr><td>编辑</td><td><input type="text" name="EditAuthor" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="keyword" /></td></tr>
<tr><td>展会地址</td><td><input type="text" name="address" /></td></tr>
<tr><td>开始时间</td><td><input type="text" name="Begintime" /></td></tr>
<tr><td>结束时间</td><td><input type="text" name="endtime" /></td></tr>
<tr><td>主办单位</td><td><input type="text" name="front" /></td></tr>
<tr><td>承办单位</td><td><input type="text" name="undertake" /></td></tr>
<tr><td>联系人</td><td><input type="text" name="linkman" /></td></tr>
<tr><td>联系电话</td><td><input type="text" name="linktel1" size="4" />-<input type="text" name="linktel2" size="4" />-<input type="text" name="linktel3" size="10" />-<input type="text" name="linktel4" size="4" /></td></tr>
<tr><td>联系地址</td><td><input type="text" name="linkaddress" /></td></tr>
<tr><td>电子邮箱</td><td><input type="text" name="linkmail" /></td></tr>
<tr><td>邮政编码</td><td><input type="text" name="linkcode" /></td></tr>
<tr><td>手机</td><td><input type="text" name="linkmobile" /></td></tr>
<tr><td>评分</td><td><input type="text" name="Rate" value="3" /></td></tr>
<tr><td>图片</td><td><input type="checkbox" name="Isphoto" value="1" /> <input type="text" name="Photo" /></td></tr>
<tr><td>介绍</td><td><textarea name="Content" rows="10" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发布" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
