<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_Ad" %>
