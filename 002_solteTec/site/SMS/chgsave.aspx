<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_chgsave" %>
<% Page_Loaded() %>
