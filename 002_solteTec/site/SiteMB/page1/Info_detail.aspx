<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Info_Detail" %>
<html>
<head><title>商机详情</title></head>
<body>
<p><a href="index.html">首页</a></p>
<% If rsp.EOF Then %>
<p>该信息不存在。</p>
<% Else %>
<table border="1">
<tr><td>标题</td><td><%= Server.HtmlEncode("" & rsp("I_title").Value) %></td></tr>
<tr><td>规格</td><td><%= Server.HtmlEncode("" & rsp("I_specification").Value) %></td></tr>
<tr><td>数量</td><td><%= Server.HtmlEncode("" & rsp("I_CountNumber").Value) %></td></tr>
<tr><td>价格</td><td><%= Server.HtmlEncode("" & rsp("I_price").Value) %></td></tr>
<tr><td>包装</td><td><%= Server.HtmlEncode("" & rsp("I_packageexplain").Value) %></td></tr>
<tr><td>图片</td><td><% If Not AppFun.IsNull(rsp("I_Pic").Value) Then %><img src="<%= AppConst.SiteUrl %>/upload/info/<%= rsp("I_Pic").Value %>" /><% End If %></td></tr>
<tr><td>说明</td><td><%= rsp("I_Explain").Value %></td></tr>
</table>
<p>本页地址：<%= Server.HtmlEncode(pageUrl) %></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
