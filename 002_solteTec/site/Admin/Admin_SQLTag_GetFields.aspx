<%@ Page Language="VB" AutoEventWireup="false" ValidateRequest="false" Inherits="solteTec.Admin_SQLTag_GetFields" %>
