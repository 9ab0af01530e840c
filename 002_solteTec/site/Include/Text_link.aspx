<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Include_Text_link" %>
<% Page_Loaded() %>
