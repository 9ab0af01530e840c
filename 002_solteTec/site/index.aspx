<%@ Page Language="VB" %>
<html>
<head><title><%= AppConst.SiteTitle %></title></head>
<body>
<h2><%= AppConst.SiteName %></h2>
<p><script type="text/javascript" src="Include/strsessionno.aspx"></script></p>
<p><a href="index.aspx">首页</a> | <a href="Info/index.aspx">商业机会</a> | <a href="Products/index.aspx">产品展厅</a>
 | <a href="Company/index.aspx">企业大全</a> | <a href="Shopping/index.aspx">订购中心</a> | <a href="classad/index.aspx">分类信息</a>
<% Dim ch = DBMS.Execute("select C_dir, C_name from Asean_channel where Isdisabled=0 order by ordernum, id")
Do While Not ch.EOF %> | <a href="<%= ch("C_dir").Value %>/index.aspx"><%= ch("C_name").Value %></a><% ch.MoveNext() : Loop : ch.Close() %>
 | <a href="feedback.aspx">留言板</a> | <a href="AD/index.aspx">广告服务</a></p>
<form method="get" action="search.aspx">
<select name="I_type"><option value="1">商机</option><option value="2">产品</option><option value="3">企业</option><option value="6">分类信息</option></select>
<input type="text" name="keyword" /> <input type="submit" value="搜索" />
</form>
<h4>最新商机</h4>
<%= CreateInfo(False, Nothing, 10, 1, 30, 1, False, False, True) %>
<h4>最新产品</h4>
<%= CreateProducts(False, Nothing, 10) %>
<h4>最新商品</h4>
<%= CreateShopping(False, Nothing, 10) %>
<h4>企业推荐</h4>
<%= CreateCompany(False, Nothing, 10) %>
<h4>分类信息</h4>
<%= CreateClassAd(False, 10) %>
<h4>资讯</h4>
<%= CreateArticle("article", 10) %>
<h4>网上调查</h4>
<script type="text/javascript" src="vote/votedy.aspx"></script>
<h4>友情链接</h4>
<%= CreateLinks(0, 20) %>
<p><a href="AD/links.aspx">更多友情链接</a> | <a href="AD/addlinks.aspx">申请友情链接</a></p>
<p><a href="Aboutme.aspx">关于我们</a> | <a href="Law/index.aspx">法律声明</a> | <a href="forgetpwd.aspx">找回密码</a></p>
<div><% Server.Execute("copyright.aspx") %></div>
</body>
</html>
<% DBMS.Close() %>
