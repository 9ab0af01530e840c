<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_main" %>
<html>
<head><title>网上商务通</title></head>
<body>
<p>欢迎您，<%= Server.HtmlEncode(AppConst.CookieUserID) %>！
<% If Not rs.EOF Then %><a href="<%= AppFun.GetCompanyUrl(AppFun.IsNull(rs("M_Habitus").Value, 0), AppFun.IsNull(rs("id").Value, 0), AppConst.CookieUserID) %>" target="_blank">我的商铺</a><% End If %></p>
<p><a href="list.aspx" target="panel">好友列表</a> | <a href="adminf.aspx" target="panel">管理好友</a> | <a href="checkinfo.aspx" target="panel">验证消息</a> | <a href="find.aspx" target="panel">查找商友</a> |
<a href="info.aspx" target="panel">最新商机</a> | <a href="news.aspx" target="panel">最新资讯</a> | <a href="changeinfo.aspx" target="panel">我的资料</a> | <a href="../user/User_system_exit.aspx">退出</a></p>
<iframe name="panel" src="list.aspx" width="100%" height="500"></iframe>
</body>
</html>
<% Page_Loaded() %>
