<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Include_Pic_link" %>
<% Page_Loaded() %>
