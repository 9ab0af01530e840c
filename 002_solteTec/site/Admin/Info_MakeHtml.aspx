<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Info_MakeHtml" %>
<html>
<head><title>生成商业机会</title></head>
<body>
<p><a href="Admin_MakeHtml.aspx?action=3&channel=info">生成全部商机页</a> | <a href="Admin_MakeHtml.aspx?action=5&channel=info">只生成未生成的</a> | <a href="Admin_MakeHtml.aspx?action=0">生成进度</a></p>
<form method="get" action="Info_MakeHtml.aspx">
关键字 <input type="text" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(keyword)) %>" />
类型 <select name="I_type"><option value="">全部</option><% For t As Integer = 1 To 6 %><option value="<%= t %>" <%= If(Convert.ToString(I_type) = t.ToString(), "selected", "") %>><%= AppFun.GetInfoTypeName(t) %></option><% Next %></select>
<input type="checkbox" name="I_paixu" value="1" <%= If(Convert.ToString(I_paixu) = "1", "checked", "") %> />排序信息
<input type="submit" value="搜索" />
</form>
<p><%= AppFun.Pagination(rs) %></p>
<form name="list" method="post" action="Admin_MakeHtml.aspx?action=4&channel=info">
<input type="hidden" name="I_type" value="<%= Server.HtmlEncode(Convert.ToString(I_type)) %>" />
<input type="hidden" name="keyword" value="<%= Server.HtmlEncode(Convert.ToString(keyword)) %>" />
<input type="hidden" name="page" value="<%= Server.HtmlEncode(Convert.ToString(Request("page"))) %>" />
<input type="hidden" name="M_user" value="" />
<table border="1">
<tr><th></th><th>ID</th><th>标题</th><th>类型</th><th>分类</th><th>会员</th><th>状态</th><th>静态页</th></tr>
<% Do While Not rs.EOF %>
<tr>
<td><input type="checkbox" name="id" value="<%= rs("id").Value %>" /></td>
<td><%= rs("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("I_title").Value)) %></td>
<td><%= AppFun.GetInfoTypeName(AppFun.IsNull(rs("I_type").Value, 0)) %></td>
<td><% Dim b = GetClassName(AppFun.IsNull(rs("I_bigclassid").Value, 0), 0) : Dim s = GetClassName(AppFun.IsNull(rs("I_smallclassid").Value, 0), 1) %><%= If(b.EOF, "", Server.HtmlEncode(Convert.ToString(b(0).Value))) %> / <%= If(s.EOF, "", Server.HtmlEncode(Convert.ToString(s(0).Value))) %><% b.Close() : s.Close() %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rs("I_userid").Value)) %></td>
<td><%= rs("I_unit").Value %></td>
<td><%= CheckHtml() %></td>
</tr>
<% rs.MoveNext : Loop %>
</table>
<input type="submit" value="生成选中的商机" />
<input type="submit" value="审核" onclick="this.form.action='Info_MakeHtml.aspx?send=shenheall';" />
<input type="submit" value="取消审核" onclick="this.form.action='Info_MakeHtml.aspx?send=cshenheall';" />
<input type="submit" value="推荐" onclick="this.form.action='Info_MakeHtml.aspx?send=tuijianall';" />
<input type="submit" value="热门" onclick="this.form.action='Info_MakeHtml.aspx?send=hotall';" />
<input type="submit" value="删除" onclick="this.form.action='Info_MakeHtml.aspx?send=delall';return confirm('确定删除？');" />
</form>
</body>
</html>
<% Page_Loaded() %>
