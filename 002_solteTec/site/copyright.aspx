<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.CopyRight" %>
<div><%= C_copyright %></div>
