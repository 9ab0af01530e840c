<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_info_editjs" %>
<html>
<head><title>修改商机JS调用</title></head>
<body>
<% If rs3.EOF Then %>
<p>找不到该JS调用。</p>
<% Else %>
<form method="post" action="info_editjs.aspx?action=save&id=<%= rs3("id").Value %>">
<table>
<tr><td>JS名称</td><td><input type="text" name="Title" value="<%= Server.HtmlEncode(Convert.ToString(rs3("Title").Value)) %>" /></td></tr>
<tr><td>分类</td><td>大类ID <input type="text" name="bigclassid" size="5" value="<%= Server.HtmlEncode(Convert.ToString(rs3("bigclassid").Value)) %>" /> 小类ID <input type="text" name="smlclassid" size="5" value="<%= Server.HtmlEncode(Convert.ToString(rs3("smlclassid").Value)) %>" />（0 为全部）</td></tr>
<tr><td>信息类型</td><td><select name="Strtype"><option value="0">全部</option><% For t As Integer = 1 To 6 %><option value="<%= t %>" <%= If(Convert.ToString(rs3("Strtype").Value) = t.ToString(), "selected", "") %>><%= AppFun.GetInfoTypeName(t) %></option><% Next %></select></td></tr>
<tr><td>显示方式</td><td><select name="pictype"><option value="0">文字</option><option value="1" <%= If(Convert.ToString(rs3("pictype").Value) = "1", "selected", "") %>>图片</option></select>
 显示类型名 <select name="showstrtype"><option value="0">否</option><option value="1" <%= If(Convert.ToString(rs3("showstrtype").Value) = "1", "selected", "") %>>是</option></select>
 打开方式 <input type="text" name="view" size="8" value="<%= Server.HtmlEncode(Convert.ToString(rs3("view").Value)) %>" /></td></tr>
<tr><td>条件</td><td><input type="checkbox" name="tuijian" value="1" <%= If(Convert.ToString(rs3("tuijian").Value) = "1", "checked", "") %> />推荐 <input type="checkbox" name="hot" value="1" <%= If(Convert.ToString(rs3("hot").Value) = "1", "checked", "") %> />热门</td></tr>
<tr><td>调用条数</td><td><input type="text" name="Num" size="5" value="<%= Server.HtmlEncode(Convert.ToString(rs3("Num").Value)) %>" /> 每行显示 <input type="text" name="Hnum" size="5" value="<%= Server.HtmlEncode(Convert.ToString(rs3("Hnum").Value)) %>" /> 显示字数 <input type="text" name="Text" size="5" value="<%= Server.HtmlEncode(Convert.ToString(rs3("Text").Value)) %>" /></td></tr>
<tr><td></td><td><input type="submit" value="保存" /> <a href="info_makejs.aspx">返回</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
