<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Classad_fixtype" %>
<html>
<head><title>合并分类广告类别</title></head>
<body>
<p><a href="Classad_list.aspx">全部广告</a> | <a href="Classad_nopass.aspx">未审核</a> | <a href="Classad_add.aspx">发布广告</a> | <a href="Classad_type.aspx">类别管理</a> | <a href="Classad_fixtype.aspx">合并类别</a></p>
<% Dim types As New System.Collections.Generic.List(Of String)
   Dim ct = DBMS.Execute("select name from Asean_classadtype order by indexid,id")
   Do While Not ct.EOF : types.Add(Convert.ToString(ct("name").Value)) : ct.MoveNext : Loop : ct.Close() %>
<form method="post" action="Classad_fixtype.aspx">
<input type="hidden" name="action" value="ok" />
把类别 <select name="cata_1"><option value="0">请选择</option><% For Each t In types %><option value="<%= Server.HtmlEncode(t) %>"><%= Server.HtmlEncode(t) %></option><% Next %></select>
的广告合并到 <select name="cata_2"><% For Each t In types %><option value="<%= Server.HtmlEncode(t) %>"><%= Server.HtmlEncode(t) %></option><% Next %></select>
<input type="checkbox" name="checkbox" value="checkbox" checked />合并后删除原类别
<input type="submit" value="合并" />
</form>
</body>
</html>
<% Page_Loaded() %>
