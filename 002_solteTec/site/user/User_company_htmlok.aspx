<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_company_htmlOK" %>
<html>
<head><title>网站生成成功</title></head>
<body>
<p><a href="user_website_config.aspx">网站设置</a> <a href="user_website_style.aspx">网站模板</a> <a href="user_website_class.aspx">栏目名称</a> <a href="user_website_link.aspx">友情链接</a> <a href="user_honor_list.aspx">荣誉证书</a> <a href="User_company_html.aspx">生成网站</a></p>
<p>您的企业网站已生成成功（模板 <%= Server.HtmlEncode("" & rsc("C_mb").Value) %>）。</p>
<p>网址：<a href="<%= AppConst.SiteUrl %>/<%= AppConst.MemberPath %>/<%= rsc("C_userid").Value %>/index.html" target="_blank"><%= AppConst.SiteUrl %>/<%= AppConst.MemberPath %>/<%= rsc("C_userid").Value %>/index.html</a></p>
<p><a href="User_system_main.aspx">返回会员中心</a></p>
</body>
</html>
<% Page_Loaded() %>
