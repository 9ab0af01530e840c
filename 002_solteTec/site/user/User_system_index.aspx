<%@ Page Language="VB" %>
<% If AppFun.IsNull(AppConst.CookieUserID) Then Response.Redirect("login.aspx?url=" & Server.UrlEncode(Request.RawUrl), True) %>
<html>
<head><title>会员中心</title></head>
<frameset cols="180,*">
<frame name="Left" src="User_system_Left.aspx" />
<frame name="main" src="<%= Server.HtmlEncode(AppFun.IsNull(Request.QueryString("jumpurl"), "User_system_main.aspx")) %>" />
</frameset>
</html>
