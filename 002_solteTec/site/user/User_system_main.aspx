<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_system_main" %>
<html>
<head><title>会员中心</title></head>
<body>
<h3>欢迎您，<%= Server.HtmlEncode("" & AppConst.CookieUserID) %></h3>
<table>
<tr><td>会员类型</td><td><%= AppFun.GetMemberTypeName(CInt(AppFun.IsNull(Member_type, 0))) %></td></tr>
<tr><td>公司资料</td><td><% If AppFun.IsNull(C_unit) OrElse CInt(C_unit) = 0 Then %>待审核<% Else %>已审核<% End If %></td></tr>
<tr><td>公司标志</td><td><% If AppFun.IsNull(C_logo) Then %>未上传<% Else %><img src="<%= C_logo %>" alt="logo" /><% End If %></td></tr>
<tr><td>手机</td><td><%= M_Combined %></td></tr>
<tr><td>传真</td><td><%= M_Fax %></td></tr>
<tr><td>邮编</td><td><%= M_Zipcode %></td></tr>
<tr><td>收到的评价</td><td>好评 <%= Appraise.Good %>，中评 <%= Appraise.General %>，差评 <%= Appraise.Bad %></td></tr>
</table>
<% If AppFun.IsNull(M_Fax) OrElse AppFun.IsNull(M_Zipcode) OrElse AppFun.IsNull(M_Combined) Then %>
<p>您的联系资料还不完整，请<a href="user_company_modi.aspx">补充公司信息</a>。</p>
<% End If %>
<p><a href="user_info_add.aspx">发布商机</a> | <a href="User_products_list.aspx">管理产品</a> | <a href="User_guest_company.aspx">收到的留言</a></p>
</body>
</html>
<% Page_Loaded() %>
