<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_adserver_detail" %>
<html>
<head><title>广告位说明</title></head>
<body>
<div><%= S_remark %></div>
<p><a href="ad_order.aspx?id=<%= Request.QueryString("id") %>">订购此广告位</a></p>
</body>
</html>
<% Page_Loaded() %>
