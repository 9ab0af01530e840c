<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.company_detail" %>
<html>
<head><title><%= Server.HtmlEncode("" & Rs("C_name").Value) %></title></head>
<body>
<img src="<%= CompanyLogo %>" alt="" />
<h3><%= Server.HtmlEncode("" & Rs("C_name").Value) %></h3>
<p>点击：<script type="text/javascript" src="../Include/Company_hit.aspx?id=<%= Rs("c_id").Value %>"></script></p>
<table border="1">
<tr><td>经营模式</td><td><%= Server.HtmlEncode("" & Rs("C_Mode").Value) %></td><td>主营产品</td><td><%= Server.HtmlEncode("" & Rs("C_PurveyProducts").Value) %></td></tr>
<tr><td>法人代表</td><td><%= Server.HtmlEncode("" & Rs("C_CEO").Value) %></td><td>注册资金</td><td><%= Server.HtmlEncode("" & Rs("C_RegFund").Value) %></td></tr>
<tr><td>员工人数</td><td><%= Server.HtmlEncode("" & Rs("C_PeopleCount").Value) %></td><td>成立时间</td><td><%= Rs("C_CreateTime").Value %></td></tr>
<tr><td>联系人</td><td><%= Server.HtmlEncode("" & Rs("M_name").Value) %></td><td>电话</td><td><%= Server.HtmlEncode("" & Rs("M_Tel").Value) %></td></tr>
<tr><td>地址</td><td colspan="3"><%= Server.HtmlEncode("" & Rs("M_Province").Value & " " & Rs("M_City").Value & " " & Rs("M_Adder").Value) %></td></tr>
</table>
<h4>公司简介</h4>
<div><%= CompanyInfo() %></div>
<h4>供求信息</h4>
<%= GetInfo(10, 2) %>
<%= Pagination() %>
<h4>信用评价</h4>
<%= AppraiseInfo() %>
<form method="post" action="detail.aspx?Id=<%= Rs("c_id").Value %>">
<input type="hidden" name="action" value="add" />
<input type="hidden" name="struserid" value="<%= Server.HtmlEncode("" & userid) %>" />
<table>
<tr><td>评价</td><td><input type="radio" name="A_appraise" value="1" checked="checked" />好评 <input type="radio" name="A_appraise" value="2" />中评 <input type="radio" name="A_appraise" value="3" />差评</td></tr>
<tr><td>评价人</td><td><input type="text" name="A_man" /></td></tr>
<tr><td>内容</td><td><textarea name="A_content" rows="4" cols="50"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="发表评价" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
