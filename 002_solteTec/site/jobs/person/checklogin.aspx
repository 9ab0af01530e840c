<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.jobs_person_checklogin" %>
<% Page_Loaded() %>
