<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Install" %>
<% Page_Loaded() %>
