<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Company_action" %>
<% Page_Loaded() %>
