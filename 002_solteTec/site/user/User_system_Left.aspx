<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_system_Left" %>
<html>
<head><title>会员中心菜单</title><base target="main" /></head>
<body>
<p><%= Server.HtmlEncode("" & AppConst.CookieUserID) %>（<%= GetMemberType() %>）<br />
积分：<% If Not jRs.EOF Then %><%= jRs("D_num").Value %><% Else %>0<% End If %></p>
<table>
<tr><th>帐户</th></tr>
<tr><td><a href="User_system_main.aspx">会员中心首页</a></td></tr>
<tr><td><a href="user_company_modi.aspx">修改公司资料</a></td></tr>
<tr><td><a href="user_company_mail.aspx">修改 E-mail</a></td></tr>
<tr><td><a href="User_company_pass.aspx">修改密码</a></td></tr>
<tr><td><a href="User_company_pay.aspx">支付方式</a></td></tr>
<tr><td><a href="User_company_star.aspx">企业之星</a></td></tr>
<tr><td><a href="User_system_updata.aspx">申请升级会员</a></td></tr>
<tr><th>供求商机</th></tr>
<tr><td><a href="user_info_add.aspx">发布商机</a></td></tr>
<tr><td><a href="User_info_list.aspx">管理商机</a></td></tr>
<tr><th>产品</th></tr>
<tr><td><a href="User_products_edit.aspx">发布产品</a></td></tr>
<tr><td><a href="User_products_list.aspx">管理产品</a></td></tr>
<tr><td><a href="User_products_price.aspx">网上商店产品</a></td></tr>
<tr><td><a href="User_products_Class.aspx">产品系列</a></td></tr>
<tr><td><a href="User_products_AddClass.aspx">添加产品系列</a></td></tr>
<tr><td><a href="User_products_photo.aspx">图片库</a></td></tr>
<tr><td><a href="User_products_Password.aspx">产品加密密码</a></td></tr>
<tr><td><a href="User_products_order.aspx">收到的订单</a></td></tr>
<tr><th>留言与评价</th></tr>
<tr><td><a href="User_guest_company.aspx">收到的留言</a></td></tr>
<tr><td><a href="User_guest_Send.aspx">发送留言</a></td></tr>
<tr><td><a href="User_guest_xunjia.aspx?type=1">商机询价</a></td></tr>
<tr><td><a href="User_guest_xunjia.aspx?type=2">产品询价</a></td></tr>
<tr><td><a href="User_appraise_list.aspx">收到的评价</a></td></tr>
<tr><th>其他</th></tr>
<tr><td><a href="User_news_list.aspx">公司新闻</a></td></tr>
<tr><td><a href="User_expo_list.aspx">展会</a></td></tr>
<tr><td><a href="User_work_list.aspx">招聘</a></td></tr>
<tr><td><a href="User_classad_list.aspx">分类广告</a></td></tr>
<tr><td><a href="User_notepad_list.aspx">记事本</a></td></tr>
<tr><td><a href="User_Friend_List.aspx">商业伙伴</a></td></tr>
<tr><td><a href="user_favorite_info.aspx">收藏夹</a></td></tr>
<tr><td><a href="user_question_list.aspx">我的提问</a></td></tr>
<tr><td><a href="user_adv_site.aspx">广告与推广</a></td></tr>
<tr><td><a href="User_company_html.aspx">生成企业网站</a></td></tr>
<tr><td><a href="User_system_exit.aspx" target="_top">退出</a></td></tr>
</table>
</body>
</html>
<% Page_Loaded() %>
