<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_checkinfo" %>
<html>
<head><title>验证消息</title></head>
<body>
<% If srs.EOF Then %>
<p>没有新的验证消息。</p>
<% Else %>
<p><%= Server.HtmlEncode("" & srs("sendnmb").Value) %> 说：<%= Server.HtmlEncode("" & srs("message").Value) %></p>
<form method="post" action="checkinfo.aspx">
<input type="hidden" name="sendnmb" value="<%= Server.HtmlEncode(AppConst.CookieUserID) %>" />
<input type="hidden" name="recvnmb" value="<%= Server.HtmlEncode("" & srs("sendnmb").Value) %>" />
<input type="hidden" name="eixttext" value="对方已拒绝你的验证！" />
加入分组：<select name="F_friendclass"><option value="1">我的好友</option><option value="2">陌生人</option><option value="3">黑名单</option></select><br />
附言：<input type="text" name="saytext" value="我已通过你的验证，也把你加为好友！" /><br />
<button type="submit" name="action" value="yes">通过并加对方为好友</button>
<button type="submit" name="action" value="ook">加对方为好友</button>
<button type="submit" name="action" value="no">拒绝</button>
</form>
<% End If %>
</body>
</html>
<% Page_Loaded() %>
