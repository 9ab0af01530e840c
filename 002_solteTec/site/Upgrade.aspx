<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Upgrade" %>
<% Page_Loaded() %>
