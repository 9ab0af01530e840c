<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Article_action" %>
<% Page_Loaded() %>
