<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_Member_add_check" %>
