<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Article_make_index" %>
