<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_system_error" %>
<html>
<head><title>会员中心提示</title></head>
<body>
<% Select Case LCase("" & Request.QueryString("action"))
   Case "info" %>
<p>您发布的供求商机已达到您的会员级别的数量上限，不能再发布新的商机。请<a href="User_system_updata.aspx">升级会员</a>或删除旧的商机。</p>
<% Case "products" %>
<p>您发布的产品已达到您的会员级别的数量上限，不能再发布或管理产品。请<a href="User_system_updata.aspx">升级会员</a>。</p>
<% Case "classad" %>
<p>您发布的分类广告已达到您的会员级别的数量上限。请<a href="User_system_updata.aspx">升级会员</a>。</p>
<% Case "honor" %>
<p>只有<%= AppConst.SiteNameFW %>会员和金牌供应商才能管理荣誉证书。请<a href="User_system_updata.aspx">升级会员</a>。</p>
<% Case Else %>
<p>您的会员级别不能使用此功能。请<a href="User_system_updata.aspx">升级会员</a>。</p>
<% End Select %>
<p><a href="User_system_main.aspx">返回会员中心</a></p>
</body>
</html>
