<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_company_html" %>
