<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_ShowMakeInfo" %>
