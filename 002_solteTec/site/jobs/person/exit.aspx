<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_exit" %>
<% Page_Loaded() %>
