<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Channel_action" %>
<% Page_Loaded() %>
