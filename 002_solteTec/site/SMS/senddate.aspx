<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.SMS_senddate" %>
<% Page_Loaded() %>
