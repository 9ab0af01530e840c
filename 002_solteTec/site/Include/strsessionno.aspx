<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Include_strsessionno" %>
<% Page_Loaded() %>
