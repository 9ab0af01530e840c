<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_Article_Edit" %>
<html>
<head><title>修改<%= C_sortname %></title></head>
<body>
<form method="post" action="Article_Edit.aspx?channelid=<%= channelid %>&id=<%= eRs("id").Value %>">
<input type="hidden" name="Send" value="ok" />
<table>
<tr><td>栏目</td><td><select name="BigClassID" onchange="fillSml(this.value, 0);"><%= AppFun.GetChannelBigClassOptions(Channeltype, channelid).Replace("value=""" & eRs("BigClassID").Value & """", "value=""" & eRs("BigClassID").Value & """ selected") %></select>
 子栏目 <select name="SmlClassid"><option value="0">无</option></select></td></tr>
<tr><td>标题</td><td><input type="text" name="Title" size="60" value="<%= Server.HtmlEncode(Convert.ToString(eRs("Title").Value)) %>" /> 颜色 <input type="text" name="Biaoticolor" size="8" value="<%= Server.HtmlEncode(Convert.ToString(eRs("Biaoticolor").Value)) %>" /></td></tr>
<tr><td>作者</td><td><input type="text" name="Author" value="<%= Server.HtmlEncode(Convert.ToString(eRs("Author").Value)) %>" /> 来源 <input type="text" name="Source" value="<%= Server.HtmlEncode(Convert.ToString(eRs("Source").Value)) %>" /> 责任编辑 <input type="text" name="EditAuthor" value="<%= Server.HtmlEncode(Convert.ToString(eRs("EditAuthor").Value)) %>" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(eRs("keyword").Value)) %>" /> 点击数 <input type="text" name="hits" size="6" value="<%= Server.HtmlEncode(Convert.ToString(eRs("hits").Value)) %>" /></td></tr>
<tr><td>阅读权限</td><td><select name="Rate"><option value="0">所有人</option><option value="3"<%= If(Convert.ToString(eRs("Rate").Value) = "3", " selected", "") %>>基本会员</option><option value="6"<%= If(Convert.ToString(eRs("Rate").Value) = "6", " selected", "") %>>正式会员</option><option value="11"<%= If(Convert.ToString(eRs("Rate").Value) = "11", " selected", "") %>>金牌供应商</option></select></td></tr>
<tr><td>内容</td><td><textarea name="Content" rows="15" cols="80"><%= Server.HtmlEncode(Convert.ToString(eRs("Content").Value)) %></textarea></td></tr>
<tr><td>图片</td><td><input type="checkbox" name="Isphoto" value="1" <%= If(AppFun.IsTrue(eRs("Isphoto").Value), "checked", "") %> />图片 <input type="text" name="Photo" value="<%= Server.HtmlEncode(Convert.ToString(eRs("Photo").Value)) %>" /></td></tr>
<tr><td>属性</td><td><input type="checkbox" name="Passed" value="1" <%= If(AppFun.IsTrue(eRs("Passed").Value), "checked", "") %> />已审核
 <input type="checkbox" name="Toutiao" value="1" <%= If(AppFun.IsTrue(eRs("Toutiao").Value), "checked", "") %> />头条
 <input type="checkbox" name="Binpai" value="1" <%= If(AppFun.IsTrue(eRs("Binpai").Value), "checked", "") %> />并排
 <input type="checkbox" name="Tuijian" value="1" <%= If(AppFun.IsTrue(eRs("Tuijian").Value), "checked", "") %> />推荐
 <input type="checkbox" name="Guding" value="1" <%= If(AppFun.IsTrue(eRs("Guding").Value), "checked", "") %> />固定</td></tr>
<% If Channeltype = "expo" Then %>
<tr><td>地址</td><td><input type="text" name="address" value="<%= Server.HtmlEncode(Convert.ToString(eRs("address").Value)) %>" /></td></tr>
<tr><td>时间</td><td><input type="text" name="Begintime" value="<%= Server.HtmlEncode(Convert.ToString(eRs("Begintime").Value)) %>" /> 至 <input type="text" name="endtime" value="<%= Server.HtmlEncode(Convert.ToString(eRs("endtime").Value)) %>" /></td></tr>
<tr><td>主办</td><td><input type="text" name="front" value="<%= Server.HtmlEncode(Convert.ToString(eRs("front").Value)) %>" /> 承办 <input type="text" name="undertake" value="<%= Server.HtmlEncode(Convert.ToString(eRs("undertake").Value)) %>" /></td></tr>
<tr><td>联系人</td><td><input type="text" name="linkman" value="<%= Server.HtmlEncode(Convert.ToString(eRs("linkman").Value)) %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="linktel1" size="4" />-<input type="text" name="linktel2" size="4" />-<input type="text" name="linktel3" size="8" /><input type="text" name="linktel4" size="4" /> <%= Server.HtmlEncode(Convert.ToString(eRs("linktel").Value)) %></td></tr>
<tr><td>地址/邮件/邮编/手机</td><td><input type="text" name="linkaddress" value="<%= Server.HtmlEncode(Convert.ToString(eRs("linkaddress").Value)) %>" /> <input type="text" name="linkmail" value="<%= Server.HtmlEncode(Convert.ToString(eRs("linkmail").Value)) %>" /> <input type="text" name="linkcode" value="<%= Server.HtmlEncode(Convert.ToString(eRs("linkcode").Value)) %>" /> <input type="text" name="linkmobile" value="<%= Server.HtmlEncode(Convert.ToString(eRs("linkmobile").Value)) %>" /></td></tr>
<% End If %>
<tr><td></td><td><input type="submit" value="保存" /> <a href="Article_Manage.aspx?channelid=<%= channelid %>"><%= C_sortname %>管理</a></td></tr>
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
fillSml(document.forms[0].BigClassID.value, <%= AppFun.IsNull(eRs("SmlClassid").Value, 0) %>);
</script>
</body>
</html>
<% Page_Loaded() %>
