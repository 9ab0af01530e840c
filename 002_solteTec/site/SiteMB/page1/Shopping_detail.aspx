<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Sitemb_Shopping_Detail" %>
<html>
<head><title>商品详情</title></head>
<body>
<p><a href="index.html">首页</a></p>
<% If rsp.EOF Then %>
<p>商品不存在。</p>
<% Else %>
<table border="1">
<tr><td>商品名称</td><td><%= Server.HtmlEncode("" & rsp("P_name").Value) %></td></tr>
<tr><td>型号</td><td><%= Server.HtmlEncode("" & rsp("P_pattern").Value) %></td></tr>
<tr><td>产地</td><td><%= Server.HtmlEncode("" & rsp("P_from").Value) %></td></tr>
<tr><td>价格</td><td><%= rsp("P_price").Value %></td></tr>
<tr><td>图片</td><td><% If Not AppFun.IsNull(rsp("P_pic").Value) Then %><img src="<%= AppConst.SiteUrl %>/upload/info/<%= rsp("P_pic").Value %>" /><% End If %></td></tr>
<tr><td>说明</td><td><%= rsp("P_Explain").Value %></td></tr>
</table>
<p><a href="<%= AppConst.SiteUrl %>/Shopping/ShoppingForm.aspx?id=<%= rsp("id").Value %>">订购</a></p>
<p>本页地址：<%= Server.HtmlEncode(pageUrl) %></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
