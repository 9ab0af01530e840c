<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_list" %>
<html>
<head><title>好友列表</title>
<script type="text/javascript">function show(id) { window.open('send.aspx?id=' + encodeURIComponent(id), '_blank'); }</script>
</head>
<body>
<% Dim names() As String = {"", "我的好友", "陌生人", "黑名单"}
For c As Integer = 1 To 3 %>
<p><%= names(c) %>（<%= GetFriendCount(c, True) %>/<%= GetFriendCount(c, False) %>）</p>
<table border="1">
<% WriteFriendList(c) %>
</table>
<% Next %>
</body>
</html>
<% Page_Loaded() %>
