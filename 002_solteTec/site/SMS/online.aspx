<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_online" %>
<html>
<head><title>网上商务通</title></head>
<body>
<% If AppFun.IsNull(Struserid) Then %>
<p>请先<a href="login.aspx?url=<%= Server.UrlEncode("online.aspx?userid=" & Request("userid")) %>">登录网上商务通</a>，再与 <%= Server.HtmlEncode("" & Request("userid")) %> 洽谈。</p>
<% Else %>
<p><a href="send.aspx?id=<%= Server.UrlEncode("" & Struserid) %>">与 <%= Server.HtmlEncode("" & Struserid) %> 洽谈</a> | <a href="addfriend.aspx?id=<%= Server.UrlEncode("" & Struserid) %>">加为好友</a> | <a href="userinfo.aspx?id=<%= Server.UrlEncode("" & Struserid) %>">查看资料</a></p>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
