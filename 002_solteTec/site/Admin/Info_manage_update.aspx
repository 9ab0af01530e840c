<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Info_manage_update" %>
<% Page_Loaded() %>
