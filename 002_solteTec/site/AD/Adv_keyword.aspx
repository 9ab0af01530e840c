<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_Adv_keyword" %>
<% Page_Loaded() %>
