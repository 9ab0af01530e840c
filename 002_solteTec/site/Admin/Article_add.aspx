<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Article_add" %>
<html>
<head><title>添加<%= C_sortname %></title></head>
<body>
<form method="post" action="Article_add.aspx?channelid=<%= channelid %>">
<input type="hidden" name="Send" value="ok" />
<table>
<tr><td>栏目</td><td><select name="BigClassID" onchange="fillSml(this.value, 0);"><%= AppFun.GetChannelBigClassOptions(Channeltype, channelid) %></select>
 子栏目 <select name="SmlClassid"><option value="0">无</option></select></td></tr>
<tr><td>标题</td><td><input type="text" name="Title" size="60" value="" /> 颜色 <input type="text" name="Biaoticolor" size="8" value="" /></td></tr>
<tr><td>作者</td><td><input type="text" name="Author" value="" /> 来源 <input type="text" name="Source" value="" /> 责任编辑 <input type="text" name="EditAuthor" value="" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="keyword" value="" /> 点击数 <input type="text" name="hits" size="6" value="0" /></td></tr>
<tr><td>阅读权限</td><td><select name="Rate"><option value="0">所有人</option><option value="3">基本会员</option><option value="6">正式会员</option><option value="11">金牌供应商</option></select></td></tr>
<tr><td>内容</td><td><textarea name="Content" rows="15" cols="80"></textarea></td></tr>
<tr><td>图片</td><td><input type="checkbox" name="Isphoto" value="1"  />图片 <input type="text" name="Photo" value="" /></td></tr>
<tr><td>属性</td><td><input type="checkbox" name="Passed" value="1"  />已审核
 <input type="checkbox" name="Toutiao" value="1"  />头条
 <input type="checkbox" name="Binpai" value="1"  />并排
 <input type="checkbox" name="Tuijian" value="1"  />推荐
 <input type="checkbox" name="Guding" value="1"  />固定</td></tr>
<% If Channeltype = "expo" Then %>
<tr><td>地址</td><td><input type="text" name="address" value="" /></td></tr>
<tr><td>时间</td><td><input type="text" name="Begintime" value="" /> 至 <input type="text" name="endtime" value="" /></td></tr>
<tr><td>主办</td><td><input type="text" name="front" value="" /> 承办 <input type="text" name="undertake" value="" /></td></tr>
<tr><td>联系人</td><td><input type="text" name="linkman" value="" /></td></tr>
<tr><td>电话</td><td><input type="text" name="linktel1" size="4" />-<input type="text" name="linktel2" size="4" />-<input type="text" name="linktel3" size="8" /><input type="text" name="linktel4" size="4" /> </td></tr>
<tr><td>地址/邮件/邮编/手机</td><td><input type="text" name="linkaddress" value="" /> <input type="text" name="linkmail" value="" /> <input type="text" name="linkcode" value="" /> <input type="text" name="linkmobile" value="" /></td></tr>
<% End If %>
<tr><td></td><td><input type="submit" value="添加" /> <a href="Article_Manage.aspx?channelid=<%= channelid %>"><%= C_sortname %>管理</a></td></tr>
</table>
</form>
<script type="text/javascript">
var selectclass = new Array();
<%= AppFun.GetChannelSmallClassArray(Channeltype, channelid) %>
function fillSml(bigId, smlId) {
  var s = document.forms[0].SmlClassid; s.length = 1;
  for (var i = 0; i < selectclass.length; i++)
    if (selectclass[i][0] == bigId) { s.options[s.length] = new Option(selectclass[i][1], selectclass[i][2]); if (selectclass[i][2] == smlId) s.selectedIndex = s.length - 1; }
}
fillSml(document.forms[0].BigClassID.value, 0);
</script>
</body>
</html>
<% Page_Loaded() %>
