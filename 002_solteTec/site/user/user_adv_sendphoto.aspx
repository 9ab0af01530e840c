<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_adv_sendphoto" %>
<html>
<head><title>投放图片广告</title></head>
<body>
<% Dim ad = DBMS.ExecCommand("select * from Asean_adclass where id=?", Val("" & Request("sortid")))
If ad.EOF Then %>
<p>请先在<a href="user_adv_site.aspx">广告位列表</a>中选择广告位。</p>
<% Else %>
<form name="adv" method="post" action="user_adv_sendphoto.aspx?action=add">
<input type="hidden" name="sortid" value="<%= ad("id").Value %>" />
<input type="hidden" name="typeid" value="<%= ad("S_typeid").Value %>" />
<input type="hidden" name="A_jifen" value="<%= ad("S_jifeng").Value %>" />
<input type="hidden" name="A_rebate" value="<%= AppFun.IsNull(ad("S_rebate").Value, 1) %>" />
<table>
<tr><td>广告位</td><td><%= Server.HtmlEncode("" & ad("S_sortname").Value) %>（<%= ad("S_w").Value %>×<%= ad("S_h").Value %>，每30天 <%= ad("S_jifeng").Value %> 积分，折扣 <%= AppFun.IsNull(ad("S_rebate").Value, 1) %>）</td></tr>
<tr><td>开始时间</td><td><input type="text" name="A_starttime" value="<%= Date.Today.ToString("yyyy-MM-dd") %>" /></td></tr>
<tr><td>结束时间</td><td><input type="text" name="A_endtime" value="<%= Date.Today.AddMonths(1).ToString("yyyy-MM-dd") %>" /></td></tr>
<tr><td>网站名称</td><td><input type="text" name="A_webname" /></td></tr>
<tr><td>网址</td><td><input type="text" name="A_website" value="http://" /></td></tr>
<tr><td>图片</td><td><input type="text" name="A_pic" id="A_pic" /> <input type="hidden" name="A_smallpic" id="A_smallpic" /><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=A_pic&amp;imgsmall=A_smallpic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td>说明</td><td><textarea name="A_explain" rows="4" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="投放" /></td></tr>
</table>
</form>
<% End If
ad.Close() %>
</body>
</html>
<% Page_Loaded() %>
