<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_guest_action" %>
<p><a href="User_guest_company.aspx">收到的留言</a> | <a href="User_guest_xunjia.aspx?type=1">商机询价</a> | <a href="User_guest_xunjia.aspx?type=2">产品询价</a></p>
<% Page_Loaded() %>
