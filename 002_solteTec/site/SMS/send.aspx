<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_send" %>
<html>
<head><title>与 <%= Server.HtmlEncode("" & recvname) %> 洽谈</title>
<script type="text/javascript">
function call(action, mesg) {
  var s = document.createElement('script');
  s.src = 'senddate.aspx?qq_id=<%= Server.UrlEncode("" & recvid) %>&action=' + action + '&mesg=' + encodeURIComponent(mesg || '') + '&t=' + new Date().getTime();
  document.body.appendChild(s);
}
</script>
</head>
<body onload="call('read')">
<table border="1">
<tr><td valign="top">
<p>对方：<%= Server.HtmlEncode("" & recvid) %> <%= Server.HtmlEncode("" & recvname) %>（<%= Server.HtmlEncode("" & C_name) %>） <%= Server.HtmlEncode("" & recvmail) %></p>
<div id="Layer5"></div>
<div id="Layer9" style="height:200px;overflow:auto"><%= jilu() %></div>
<form onsubmit="call('post', this.saytext.value); return false;">
<textarea name="saytext" id="saytext" cols="50" rows="3"></textarea><br />
<input type="submit" value="发送" /> <input type="button" value="接收" onclick="call('refresh')" />
</form>
</td><td valign="top">
<%= namecard() %>
<p>供应信息 <%= c_info() %> 条，产品 <%= c_products() %> 条</p>
<%= info() %>
</td></tr>
</table>
</body>
</html>
<% Page_Loaded() %>
