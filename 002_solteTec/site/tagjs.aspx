<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.TagJS" %>
