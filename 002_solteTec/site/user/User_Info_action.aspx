<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_Info_action" %>
<% Page_Loaded() %>
