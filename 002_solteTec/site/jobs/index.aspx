<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_index" %>
<html>
<head><title>人才频道</title></head>
<body>
<p><a href="jobs.aspx">招聘职位</a> | <a href="persons.aspx">求职简历</a> | <a href="Member.aspx">个人求职注册</a></p>
<p>企业 <%= CompanyCount %> 家，招聘职位 <%= WordCount %> 个，求职会员 <%= PersonCount %> 人，简历 <%= JobCount %> 份，求职信 <%= WorksboxCount %> 封，站内信 <%= PmailboxCount %> 封。</p>
<form method="post" action="person/checklogin.aspx">
个人求职登录：用户名 <input type="text" name="uname" /> 密码 <input type="password" name="pwd" /> <input type="submit" value="登录" />
</form>
<form method="get" action="search.aspx">
<select name="stype"><option value="company">招聘信息</option><option value="person">求职简历</option></select>
关键字 <input type="text" name="key" /> 工作地点 <input type="text" name="gzdd" value="noxz" /> <input type="submit" value="搜索" />
</form>
<h3>最新招聘</h3>
<%= NewWorks() %>
<h3>最新求职</h3>
<%= NewPersons() %>
</body>
</html>
<% Page_Loaded() %>
