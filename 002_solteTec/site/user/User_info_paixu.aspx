<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_info_paixu" %>
<% Page_Loaded() %>
