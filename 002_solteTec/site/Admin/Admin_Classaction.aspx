<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_Classaction" %>
<% Page_Loaded() %>
