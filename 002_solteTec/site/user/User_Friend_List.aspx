<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_Friend_List" %>
<html>
<head><title>商业伙伴</title></head>
<body>
<p><a href="user_Friend_add.aspx">添加商友</a> <a href="User_Friend_chatmsg.aspx">消息记录</a> <a href="user_Friend_address.aspx">通讯录</a></p>
<p>商友总数：<%= GetCountAddMyFriendall() %></p>
<form name="friends" method="post" action="User_Friend_List.aspx">
<input type="hidden" name="Strsend" value="isok" />
<% Do While Not cRs.EOF %>
<h3><%= Server.HtmlEncode("" & cRs("C_Name").Value) %>（<%= GetCountAddMyFriend(cRs("id").Value) %>）</h3>
<table border="1">
<tr><th>选择</th><th>会员</th><th>地区</th><th>供应</th><th>求购</th></tr>
<% Dim f = GetGroupFriend()
Do While Not f.EOF %>
<tr><td><input type="checkbox" name="ID" value="<%= f("id").Value %>" /></td><td><%= Server.HtmlEncode("" & f("M_userid").Value) %></td><td><%= f("M_Province").Value %> <%= f("M_City").Value %></td>
<td><%= GetFriendInfosale(f("M_userid").Value) %></td><td><%= GetFriendInfobuy(f("M_userid").Value) %></td></tr>
<% f.MoveNext() : Loop
f.Close() %>
</table>
<% cRs.MoveNext() : Loop %>
<p><input type="submit" value="删除选中的商友" /></p>
</form>
</body>
</html>
<% Page_Loaded() %>
