<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_Info_P_Add" %>
<html>
<head><title>产品发布为商机</title></head>
<body>
<p>联系人：<%= Server.HtmlEncode("" & Rs("M_Name").Value) %>（<%= Server.HtmlEncode("" & Rs("M_Email").Value) %>）　公司：<%= Server.HtmlEncode("" & Rs("C_name").Value) %></p>
<form name="info" method="post" action="Info_P_Add.aspx?Id=<%= iRs("id").Value %>">
<input type="hidden" name="send" value="isok" />
<input type="hidden" name="I_BigClassId" value="<%= iRs("P_BigClassID").Value %>" />
<input type="hidden" name="I_SmallClassId" value="<%= iRs("P_SmallClassID").Value %>" />
<input type="hidden" name="I_ThreeClassId" value="0" />
<table>
<tr><td>类型</td><td><select name="I_Type"><option value="1">供应</option><option value="2">求购</option><option value="3">合作</option><option value="4">代理</option><option value="5">库存</option><option value="6">加工</option></select></td></tr>
<tr><td>标题</td><td><input type="text" name="I_title" value="<%= Server.HtmlEncode("" & iRs("P_name").Value) %>" /></td></tr>
<tr><td>关键字</td><td><input type="text" name="I_Keyword" value="<%= Server.HtmlEncode("" & iRs("P_name").Value) %>" /> <input type="text" name="I_KeywordB" /> <input type="text" name="I_KeywordC" /></td></tr>
<tr><td>有效期</td><td><select name="I_JzTime"><option value="10">10 天</option><option value="20">20 天</option><option value="30" selected="selected">30 天</option><option value="90">90 天</option></select></td></tr>
<tr><td>规格</td><td><input type="text" name="I_specification" value="<%= Server.HtmlEncode("" & iRs("P_pattern").Value) %>" /></td></tr>
<tr><td>数量</td><td><input type="text" name="I_CountNumber" /></td></tr>
<tr><td>包装</td><td><input type="text" name="I_packageexplain" /></td></tr>
<tr><td>价格</td><td><input type="text" name="I_price" value="<%= Server.HtmlEncode("" & iRs("P_price").Value) %>" /></td></tr>
<tr><td>图片</td><td><input type="text" name="I_Pic" value="<%= Server.HtmlEncode("" & iRs("P_Pic").Value) %>" /> <input type="hidden" name="I_smallPic" value="<%= Server.HtmlEncode("" & iRs("P_smallPic").Value) %>" /></td></tr>
<tr><td>详细说明</td><td><textarea name="I_explain" rows="8" cols="60"><%= Server.HtmlEncode("" & iRs("P_Explain").Value) %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发布" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
