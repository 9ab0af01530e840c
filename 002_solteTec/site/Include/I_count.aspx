<%@ Page Language="VB" Inherits="solteTec.Include_I_count" %>
<table border="1">
<tr><td>商机信息</td><td><%= info() %></td></tr>
<tr><td>供应</td><td><%= info(1) %></td><td>求购</td><td><%= info(2) %></td></tr>
<tr><td>产品</td><td><%= products() %></td></tr>
<tr><td>企业</td><td><%= company() %></td></tr>
<tr><td>金牌供应商</td><td><%= memberj() %></td><td>银牌会员</td><td><%= membery() %></td></tr>
<tr><td><%= AppConst.SiteNameFW %>会员</td><td><%= members() %></td><td>免费会员</td><td><%= memberf() %></td></tr>
<tr><td>未验证会员</td><td><%= membern() %></td></tr>
<tr><td>最新会员</td><td><%= membernew() %></td></tr>
<tr><td>待验证会员</td><td><%= newmember() %></td></tr>
</table>
