<%@ Page Language="VB" Inherits="solteTec.Admin_Admin_votecode" %>
<html>
<head><title>投票调用代码</title></head>
<body>
<p>把下面的代码放到要显示投票的页面中（不带 id 时显示最新的投票）：</p>
<textarea name="code" rows="3" cols="90"><%= Server.HtmlEncode("<script type=""text/javascript"" src=""" & AppConst.SiteUrl & "/vote/votedy.aspx" & If(Val(Request("id")) > 0, "?id=" & Val(Request("id")), "") & """></script>") %></textarea>
<p><a href="Admin_votelist.aspx">返回</a></p>
</body>
</html>
