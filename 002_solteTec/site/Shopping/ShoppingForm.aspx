<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.shopping_ShoppingForm" %>
