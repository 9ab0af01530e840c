<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_adv_sendsort" %>
<html>
<head><title>购买分类广告</title></head>
<body>
<form name="adv" method="post" action="user_adv_sendkeyword.aspx?action=add">
<table>
<tr><td>行业分类</td><td><select name="SmallClassId"><% Dim sc = DBMS.Execute("select s.id,s.PSC_name,b.PBC_name from Asean_SmallClass s left join Asean_BigClass b on (b.id=s.PSC_bigid) order by s.PSC_bigid,s.id")
Do While Not sc.EOF %><option value="<%= sc("id").Value %>"><%= sc("PBC_name").Value %> / <%= sc("PSC_name").Value %></option><% sc.MoveNext : Loop : sc.Close() %></select></td></tr>
<tr><td>频道</td><td><select name="menuid"><option value="1">商业机会</option><option value="2">产品大全</option><option value="3">企业大全</option></select></td></tr>
<tr><td>广告形式</td><td><select name="typeid"><option value="1">Banner横幅</option><option value="2">擎天柱</option></select></td></tr>
<tr><td>积分</td><td><input type="text" name="jifeng" value="200" /></td></tr>
<tr><td>投放天数</td><td><input type="text" name="datatimed" value="30" /></td></tr>
<tr><td>图片</td><td><input type="text" name="pic" id="pic" /> <input type="hidden" name="smallpic" id="smallpic" /><br />
<iframe src="../upload/imageShowload.aspx?imgvalue=pic&amp;imgsmall=smallpic" width="400" height="40" frameborder="0"></iframe></td></tr>
<tr><td>网址</td><td><input type="text" name="weburl" value="http://" /></td></tr>
<tr><td>说明</td><td><textarea name="remark" rows="4" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="购买" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
