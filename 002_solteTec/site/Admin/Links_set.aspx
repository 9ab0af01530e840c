<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Links_set" %>
<% Page_Loaded() %>
