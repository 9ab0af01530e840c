<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Products_detail" %>
<html>
<head><title><%= Server.HtmlEncode("" & rslist("P_name").Value) %> - 产品展厅</title></head>
<body>
<%= CompanyLogo() %>
<h3><%= Server.HtmlEncode("" & rslist("P_name").Value) %></h3>
<table><tr><td><%= SmallPicture() %></td><td><%= InfoSummary() %></td></tr></table>
<p>价格：<%= rslist("P_Price").Value %>　点击：<%= rslist("p_hits").Value %></p>
<p><a href="sendjx.aspx?id=<%= rslist("id").Value %>&amp;strid=<%= Server.UrlEncode("" & p_userid) %>">留言询价</a>
 | <a href="../user/user_favorite_info.aspx?F_id=<%= rslist("id").Value %>&amp;F_type=2&amp;send=add">加入收藏</a></p>
<a name="big"></a>
<%= BigPicture() %>
<h4>产品说明</h4>
<%= InfoDetail() %>
<h4>公司信息</h4>
<%= CompanyNameCard() %>
<%= CompanyInfo() %>
<h4>该公司其他产品</h4>
<%= RecordList() %>
<%= Pagination() %>
</body>
</html>
<% Page_Loaded() %>
