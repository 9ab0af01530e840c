<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_jifeng" %>
<html>
<head><title>会员积分</title></head>
<body>
<form method="post" action="Member_jifeng.aspx">
<input type="hidden" name="strsend" value="isok" />
会员登录名 <input type="text" name="D_userid" value="<%= Server.HtmlEncode(Convert.ToString(AddUser)) %>" />
充值点数 <input type="text" name="D_num" />
<input type="submit" value="充值" />
</form>
<p><%= AppFun.Pagination(rsJ, CInt(LngPage)) %></p>
<table border="1">
<tr><th>ID</th><th>会员</th><th>公司</th><th>点数</th><th>开通时间</th><th>最后充值</th><th>次数</th><th>操作</th></tr>
<% For i As Integer = 1 To rsJ.PageSize
     If rsJ.EOF Then Exit For %>
<tr>
<td><%= rsJ("id").Value %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rsJ("D_userid").Value)) %></td>
<td><%= Server.HtmlEncode(Convert.ToString(rsJ("C_Name").Value)) %></td>
<td><%= rsJ("D_num").Value %></td>
<td><%= rsJ("D_starttime").Value %></td>
<td><%= rsJ("D_endtime").Value %></td>
<td><%= rsJ("D_hits").Value %></td>
<td><a href="Member_jifeng.aspx?action=esc&id=<%= rsJ("id").Value %>" onclick="return confirm('清除该会员的点数？');">清零</a></td>
</tr>
<% rsJ.MoveNext
   Next %>
</table>
</body>
</html>
<% Page_Loaded() %>
