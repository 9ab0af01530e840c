<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_Adv_sitydy" %>
<html>
<head><title>广告位调用代码</title></head>
<body>
<% If eRs.EOF Then %>
<p>未找到该广告位。</p>
<% Else %>
<p>广告位：<%= Server.HtmlEncode(Convert.ToString(eRs("S_sortname").Value)) %>（<%= eRs("S_w").Value %>×<%= eRs("S_h").Value %>）</p>
<p>把下面的代码放到要显示广告的页面中：</p>
<textarea name="code" rows="3" cols="90"><%= Server.HtmlEncode("<script type=""text/javascript"" src=""" & AppConst.SiteUrl & "/AD/ad.aspx?typeid=" & eRs("id").Value & "&adnum=" & eRs("S_num").Value & """></script>") %></textarea>
<% End If %>
<p><a href="Admin_Adv_site.aspx">返回</a></p>
</body>
</html>
<% Page_Loaded() %>
