<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.search" %>
<% Page_Loaded() %>
