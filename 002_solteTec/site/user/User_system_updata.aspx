<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_system_updata" %>
<% Dim tel() As String = Split("" & mRs("M_tel").Value & "--", "-") %>
<html>
<head><title>申请升级会员</title></head>
<body>
<p>当前会员类型：<%= AppFun.GetMemberTypeName(CInt(AppFun.IsNull(mRs("M_Habitus").Value, 0))) %></p>
<form name="updata" method="post" action="User_system_updata.aspx">
<input type="hidden" name="Strsend" value="isok" />
<table>
<tr><td>申请类型</td><td><select name="type"><option value="6"><%= AppConst.SiteNameFW %>会员</option><option value="11">金牌供应商</option></select></td></tr>
<tr><td>姓名</td><td><input type="text" name="firstName" value="<%= Server.HtmlEncode("" & mRs("M_name").Value) %>" /></td></tr>
<tr><td>性别</td><td><input type="text" name="sex" value="<%= Server.HtmlEncode("" & mRs("M_sex").Value) %>" /></td></tr>
<tr><td>公司名称</td><td><input type="text" name="companyName" value="<% If Not cRs.EOF Then %><%= Server.HtmlEncode("" & cRs("C_name").Value) %><% End If %>" /></td></tr>
<tr><td>职位</td><td><input type="text" name="jobTitle" value="<% If Not cRs.EOF Then %><%= Server.HtmlEncode("" & cRs("C_jobs").Value) %><% End If %>" /></td></tr>
<tr><td>电话</td><td><input type="text" name="phoneCountry" size="4" value="<%= Server.HtmlEncode(tel(0)) %>" />-<input type="text" name="phoneArea" size="4" value="<%= Server.HtmlEncode(tel(1)) %>" />-<input type="text" name="phoneNumber" value="<%= Server.HtmlEncode(tel(2)) %>" /></td></tr>
<tr><td>手机</td><td><input type="text" name="mobileNo" value="<%= Server.HtmlEncode("" & mRs("M_Combined").Value) %>" /></td></tr>
<tr><td>E-mail</td><td><input type="text" name="Email" value="<%= Server.HtmlEncode("" & mRs("M_email").Value) %>" /></td></tr>
<tr><td></td><td><input type="submit" value="提交申请" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
