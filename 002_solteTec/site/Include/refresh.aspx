<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Include_refresh" %>
<html>
<head><meta http-equiv="refresh" content="60" /><title>新消息</title></head>
<body>
<% If Not rsmsg.EOF Then %><p>您有 <%= rsmsg.RecordCount %> 条新消息。</p><% End If %>
<% If Not srs.EOF Then %><p>您有 <%= srs.RecordCount %> 条好友请求。</p><% End If %>
</body>
</html>
<% Page_Loaded() %>
