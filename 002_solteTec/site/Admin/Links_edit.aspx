<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Links_edit" %>
<html>
<head><title>修改友情链接</title></head>
<body>
<form method="post" action="Links_set.aspx?action=Link_edit&id=<%= rssort("id").Value %>">
<input type="hidden" name="id" value="<%= rssort("id").Value %>" />
<table>
<tr><td>网站名称</td><td><input type="text" name="l_name" value="<%= Server.HtmlEncode(Convert.ToString(rssort("L_Name").Value)) %>" /></td></tr>
<tr><td>网址</td><td><input type="text" name="L_url" value="<%= Server.HtmlEncode(Convert.ToString(rssort("L_Url").Value)) %>" /></td></tr>
<tr><td>类别</td><td><select name="L_type">
<% Dim names() As String = {"", "展会合作", "媒体联盟", "合作伙伴", "知名厂家", "其它链接", "合作社区"}
   For t As Integer = 1 To 6 %><option value="<%= t %>"<%= If(AppFun.IsNull(rssort("L_type").Value, 0) = t, " selected", "") %>><%= names(t) %></option><% Next %>
</select></td></tr>
<tr><td>形式</td><td><select name="L_tw"><option value="0">文字</option><option value="1"<%= If(AppFun.IsTrue(rssort("L_tw").Value), " selected", "") %>>LOGO</option></select></td></tr>
<tr><td>LOGO 地址</td><td><input type="text" name="L_pic" value="<%= Server.HtmlEncode(Convert.ToString(rssort("L_pic").Value)) %>" /></td></tr>
<tr><td>审核</td><td><select name="L_unit"><option value="0">未审</option><option value="1"<%= If(AppFun.IsTrue(rssort("L_unit").Value), " selected", "") %>>已审</option></select></td></tr>
<tr><td>排序</td><td><input type="text" name="L_order" value="<%= rssort("L_order").Value %>" /></td></tr>
<tr><td></td><td><input type="submit" value="修改" /> <a href="Links_manger.aspx">返回</a></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
