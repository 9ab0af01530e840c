<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_system_exit" %>
