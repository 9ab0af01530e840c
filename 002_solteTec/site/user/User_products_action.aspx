<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_products_action" %>
<% Page_Loaded() %>
