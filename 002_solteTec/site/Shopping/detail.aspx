<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.shopping_detail" %>
<html>
<head><title><%= Server.HtmlEncode("" & rslist("P_name").Value) %> - 订购中心</title></head>
<body>
<%= CompanyLogo() %>
<h3><%= Server.HtmlEncode("" & rslist("P_name").Value) %></h3>
<table><tr><td><%= SmallPicture() %></td><td><%= InfoSummary() %></td></tr></table>
<p><a href="ShoppingForm.aspx?id=<%= rslist("id").Value %>">在线订购</a>
 | <a href="ShoppingCart.aspx">查看购物车</a>
 | <a href="sendform.aspx?url=<%= Server.UrlEncode(AppConst.SiteUrl & "/Shopping/detail.aspx?id=" & rslist("id").Value) %>">推荐给朋友</a></p>
<a name="big"></a>
<%= BigPicture() %>
<h4>商品说明</h4>
<%= InfoDetail() %>
<h4>公司信息</h4>
<%= CompanyNameCard() %>
<%= CompanyInfo() %>
<h4>该公司其他商品</h4>
<%= RecordList() %>
<%= Pagination() %>
</body>
</html>
<% Page_Loaded() %>
