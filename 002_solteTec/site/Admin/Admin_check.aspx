<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Admin_check" %>
