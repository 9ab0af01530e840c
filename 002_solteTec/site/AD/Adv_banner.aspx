<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_Adv_banner" %>
<% Page_Loaded() %>
