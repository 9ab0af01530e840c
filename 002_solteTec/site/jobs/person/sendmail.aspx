<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_sendmail" %>
<% Page_Loaded() %>
