<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_SQLTag" %>
<html>
<head><title>SQL标签管理</title></head>
<body>
<p><a href="Admin_SQLTag_Add.aspx">添加SQL标签</a> | <a href="Admin_SQLTag.aspx?action=back">备份标签</a> | <a href="Admin_SQLTag.aspx?action=rest">恢复标签</a> | <a href="Admin_SQLTag.aspx?action=restdll">从 bin 导入标签</a></p>
<p><%= AppFun.Pagination(rslist, AppFun.IsNull(Request("page"), 1)) %></p>
<table border="1">
<tr><th>ID</th><th>标签名</th><th>语言</th><th>类型</th><th>状态</th><th>说明</th><th>调用</th><th>操作</th></tr>
<% For i As Integer = 1 To rslist.PageSize
     If rslist.EOF Then Exit For %>
<tr>
<td><%= rslist("ID").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rslist("T_Name").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rslist("T_Language").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rslist("T_Type").Value)) %></td>
<td><%= If(AppFun.IsTrue(rslist("IsUsable").Value), "可用", "停用") %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rslist("T_Remark").Value)) %></td>
<td>[ST,<%= Server.HtmlEncode(Convert.ToString(rslist("T_Name").Value)) %>()]</td>
<td><a href="Admin_SQLTag_Edit.aspx?id=<%= rslist("ID").Value %>">修改</a>
 | <a href="../tagjs.aspx?p=1&t=<%= Server.UrlEncode("SQLTAG(" & Convert.ToString(rslist("T_Name").Value) & ")") %>" target="_blank">预览</a>
 | <% If AppFun.IsTrue(rslist("IsUsable").Value) Then %><a href="Admin_SQLTag.aspx?action=disable&id=<%= rslist("ID").Value %>">停用</a><% Else %><a href="Admin_SQLTag.aspx?action=enable&id=<%= rslist("ID").Value %>">启用</a><% End If %>
 | <a href="Admin_SQLTag.aspx?action=del&id=<%= rslist("ID").Value %>" onclick="return confirm('确定删除？');">删除</a></td>
</tr>
<% rslist.MoveNext
   Next %>
</table>
</body>
</html>
