<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Vote_votetou" %>
<% Page_Loaded() %>
