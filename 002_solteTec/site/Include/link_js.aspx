<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Include_link_js" %>
