<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_manager_add" %>
<html>
<head><title>管理员管理</title></head>
<body>
<table>
<tr><th>ID</th><th>用户名</th><th>姓名</th><th>超级管理员</th><th>权限</th><th>登录次数</th><th>最后登录</th><th>操作</th></tr>
<% Do While Not Rs.EOF %>
<tr><td><%= Rs("id").Value %></td><td><%= Server.HtmlEncode(Convert.ToString(Rs("M_userid").Value)) %></td><td><%= Server.HtmlEncode(Convert.ToString(Rs("M_Nmae").Value)) %></td><td><%= Rs("Purview").Value %></td><td><%= Rs("M_Role").Value %></td><td><%= Rs("M_LoginCount").Value %></td><td><%= Rs("M_LoginTime").Value %></td>
<td><a href="Admin_manager_edit.aspx?id=<%= Rs("id").Value %>">修改</a> | <a href="Admin_manager_add.aspx?action=pass&amp;id=<%= Rs("id").Value %>">密码恢复为123456</a> | <a href="Admin_manager_add.aspx?action=del&amp;id=<%= Rs("id").Value %>">删除</a></td></tr>
<% Rs.MoveNext : Loop %>
</table>
<form name="form1" method="post" action="Admin_manager_add.aspx">
<input type="hidden" name="action" value="save" />
<table>
<tr><th colspan="2">添加管理员</th></tr>
<tr><td>用户名</td><td><input type="text" name="user" /></td></tr>
<tr><td>密码</td><td><input type="password" name="pass" /></td></tr>
<tr><td>姓名</td><td><input type="text" name="M_Nmae" /></td></tr>
<tr><td>级别</td><td><label><input type="radio" name="Purview" value="0" checked />普通管理员</label> <label><input type="radio" name="Purview" value="1" />超级管理员</label></td></tr>
<tr><td>权限</td><td>
<label><input type="checkbox" name="M_Role" value="System" />系统设置</label>
<label><input type="checkbox" name="M_Role" value="Mamage" />管理员管理</label>
<label><input type="checkbox" name="M_Role" value="Channel" />频道管理</label>
<label><input type="checkbox" name="M_Role" value="Ghtml" />静态页面与标签</label>
<label><input type="checkbox" name="M_Role" value="Member" />会员</label>
<label><input type="checkbox" name="M_Role" value="Company" />企业</label>
<label><input type="checkbox" name="M_Role" value="Info" />供求信息</label>
<label><input type="checkbox" name="M_Role" value="Products" />产品</label>
<label><input type="checkbox" name="M_Role" value="Shopping" />商城</label>
<label><input type="checkbox" name="M_Role" value="Classad" />分类广告</label>
<label><input type="checkbox" name="M_Role" value="Adv" />广告</label>
<label><input type="checkbox" name="M_Role" value="Jifeng" />推广积分</label>
<label><input type="checkbox" name="M_Role" value="Infotj" />信息推荐</label>
<label><input type="checkbox" name="M_Role" value="Vote" />投票</label>
<label><input type="checkbox" name="M_Role" value="Guestbook" />留言</label>
<label><input type="checkbox" name="M_Role" value="Xunjia" />询价</label>
<label><input type="checkbox" name="M_Role" value="Chatmsg" />聊天记录</label>
<label><input type="checkbox" name="M_Role" value="Friend" />友情链接</label>
<label><input type="checkbox" name="M_Role" value="Jobs" />招聘</label>
<label><input type="checkbox" name="M_Role" value="Case" />案例</label>
<% Do While Not cRs.EOF %>
<label><input type="checkbox" name="M_Role" value="<%= cRs("C_dir").Value %>" /><%= cRs("C_name").Value %></label>
<% cRs.MoveNext : Loop %>
</td></tr>
<tr><td></td><td><input type="submit" value="添加" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
