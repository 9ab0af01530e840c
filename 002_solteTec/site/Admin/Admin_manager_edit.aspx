<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_manager_edit" %>
<html>
<head><title>修改管理员</title></head>
<body>
<% If Not Rs1.EOF Then %>
<form name="form1" method="post" action="Admin_manager_edit.aspx?id=<%= Rs1("id").Value %>">
<input type="hidden" name="action" value="up" />
<table>
<tr><th colspan="2">修改管理员</th></tr>
<tr><td>用户名</td><td><%= Server.HtmlEncode(Convert.ToString(Rs1("M_userid").Value)) %></td></tr>
<tr><td>新密码</td><td><input type="password" name="pass" /> （不修改请留空）</td></tr>
<tr><td>姓名</td><td><input type="text" name="M_Nmae" value="<%= Server.HtmlEncode(Convert.ToString(Rs1("M_Nmae").Value)) %>" /></td></tr>
<tr><td>级别</td><td><label><input type="radio" name="Purview" value="0" <%= If(AppFun.IsTrue(Rs1("Purview").Value), "", "checked") %> />普通管理员</label> <label><input type="radio" name="Purview" value="1" <%= If(AppFun.IsTrue(Rs1("Purview").Value), "checked", "") %> />超级管理员</label></td></tr>
<tr><td>权限</td><td>
<label><input type="checkbox" name="M_Role" value="System" <% CheckPurview("System") %> />系统设置</label>
<label><input type="checkbox" name="M_Role" value="Mamage" <% CheckPurview("Mamage") %> />管理员管理</label>
<label><input type="checkbox" name="M_Role" value="Channel" <% CheckPurview("Channel") %> />频道管理</label>
<label><input type="checkbox" name="M_Role" value="Ghtml" <% CheckPurview("Ghtml") %> />静态页面与标签</label>
<label><input type="checkbox" name="M_Role" value="Member" <% CheckPurview("Member") %> />会员</label>
<label><input type="checkbox" name="M_Role" value="Company" <% CheckPurview("Company") %> />企业</label>
<label><input type="checkbox" name="M_Role" value="Info" <% CheckPurview("Info") %> />供求信息</label>
<label><input type="checkbox" name="M_Role" value="Products" <% CheckPurview("Products") %> />产品</label>
<label><input type="checkbox" name="M_Role" value="Shopping" <% CheckPurview("Shopping") %> />商城</label>
<label><input type="checkbox" name="M_Role" value="Classad" <% CheckPurview("Classad") %> />分类广告</label>
<label><input type="checkbox" name="M_Role" value="Adv" <% CheckPurview("Adv") %> />广告</label>
<label><input type="checkbox" name="M_Role" value="Jifeng" <% CheckPurview("Jifeng") %> />推广积分</label>
<label><input type="checkbox" name="M_Role" value="Infotj" <% CheckPurview("Infotj") %> />信息推荐</label>
<label><input type="checkbox" name="M_Role" value="Vote" <% CheckPurview("Vote") %> />投票</label>
<label><input type="checkbox" name="M_Role" value="Guestbook" <% CheckPurview("Guestbook") %> />留言</label>
<label><input type="checkbox" name="M_Role" value="Xunjia" <% CheckPurview("Xunjia") %> />询价</label>
<label><input type="checkbox" name="M_Role" value="Chatmsg" <% CheckPurview("Chatmsg") %> />聊天记录</label>
<label><input type="checkbox" name="M_Role" value="Friend" <% CheckPurview("Friend") %> />友情链接</label>
<label><input type="checkbox" name="M_Role" value="Jobs" <% CheckPurview("Jobs") %> />招聘</label>
<label><input type="checkbox" name="M_Role" value="Case" <% CheckPurview("Case") %> />案例</label>
<% Do While Not Rs.EOF %>
<label><input type="checkbox" name="M_Role" value="<%= Rs("C_dir").Value %>" <% CheckPurview(Rs("C_dir").Value) %> /><%= Rs("C_name").Value %></label>
<% Rs.MoveNext : Loop %>
</td></tr>
<tr><td></td><td><input type="submit" value="修改" /> <a href="Admin_manager_add.aspx">返回</a></td></tr>
</table>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
