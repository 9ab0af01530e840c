<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Classad_del" %>
<% Page_Loaded() %>
