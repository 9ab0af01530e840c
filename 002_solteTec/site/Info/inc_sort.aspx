<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Info_inc_sort" %>
