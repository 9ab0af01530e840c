<%@ Page Language="VB" %>
<% Dim channelDir As String = AppFun.GetChannel() %>
<html>
<head><title><%= GetChannelProperty(channelDir, "C_name", "C_dir") %></title></head>
<body>
<h3><%= GetChannelProperty(channelDir, "C_name", "C_dir") %></h3>
<p><%= CreateArticleNavigation(channelDir) %></p>
<form method="get" action="search.aspx">
<input type="text" name="keyword" />
<select name="news"><option value="0">标题</option><option value="1">内容</option></select>
<input type="submit" value="搜索" />
</form>
<iframe src="Top_Pic.aspx" width="100%" height="200" frameborder="0"></iframe>
<h4>最新</h4>
<%= CreateArticle(channelDir, 10) %>
<%= CreateArticleClass(channelDir) %>
</body>
</html>
<% DBMS.Close() %>
