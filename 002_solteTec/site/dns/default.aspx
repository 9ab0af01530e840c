<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.dns_default" %>
