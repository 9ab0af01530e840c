<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Article_ClickCount" %>
