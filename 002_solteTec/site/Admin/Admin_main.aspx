<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_main" %>
<html>
<head><title>后台首页</title></head>
<body>
<table>
<tr><th colspan="2">管理员信息</th></tr>
<tr><td>管理员</td><td><%= Server.HtmlEncode(Convert.ToString(ManagerInfo("M_userid"))) %></td></tr>
<tr><td>登录次数</td><td><%= ManagerInfo("M_LoginCount") %></td></tr>
<tr><td>上次登录IP</td><td><%= ManagerInfo("M_LoginIP") %></td></tr>
<tr><td>上次登录时间</td><td><%= ManagerInfo("M_LoginTime") %></td></tr>
<tr><th colspan="2">网站统计</th></tr>
<tr><td>网站占用空间</td><td><%= GetSiteSize() %></td></tr>
<tr><td>供求信息</td><td><%= info() %></td></tr>
<tr><td>产品</td><td><%= Products() %></td></tr>
<tr><td>企业</td><td><%= Company() %></td></tr>
<tr><td>文章</td><td><%= News() %></td></tr>
<tr><td>会员总数</td><td><%= MemberCount() %></td></tr>
<tr><td>未审核会员</td><td><%= MemberTypeCount(0) %></td></tr>
<tr><td>免费会员</td><td><%= MemberTypeCount(3) %></td></tr>
<tr><td><%= AppConst.SiteNameFW %>会员</td><td><%= MemberTypeCount(6) %></td></tr>
<tr><td>金牌供应商</td><td><%= MemberTypeCount(11) %></td></tr>
<tr><td>最新注册会员</td><td><%= MemberNew() %></td></tr>
<tr><td>待审核会员</td><td><%= NewMember() %></td></tr>
<tr><th colspan="2">组件</th></tr>
<% For i As Integer = 0 To 3 %>
<tr><td colspan="2"><%= obj(i) %></td></tr>
<% Next %>
</table>
</body>
</html>
<% Page_Loaded() %>
