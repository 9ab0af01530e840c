<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_ClassAd_Detail" %>
<html>
<head><title>分类信息</title></head>
<body>
<p><a href="index.html">首页</a></p>
<% If Not rsp.EOF Then %>
<table border="1">
<tr><td>标题</td><td><%= Server.HtmlEncode("" & rsp("title").Value) %></td></tr>
<tr><td>内容</td><td><%= Server.HtmlEncode("" & rsp("text").Value) %></td></tr>
<tr><td>联系人</td><td><%= Server.HtmlEncode("" & rsp("username").Value) %></td></tr>
<tr><td>电话</td><td><%= Server.HtmlEncode("" & rsp("tel").Value) %></td></tr>
<tr><td>图片</td><td><% If Not AppFun.IsNull(rsp("pic").Value) Then %><img src="<%= AppConst.SiteUrl %>/upload/classad/<%= rsp("pic").Value %>" /><% End If %></td></tr>
<tr><td>时间</td><td><%= rsp("date").Value %></td></tr>
</table>
<p>本页地址：<%= Server.HtmlEncode(pageUrl) %></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
