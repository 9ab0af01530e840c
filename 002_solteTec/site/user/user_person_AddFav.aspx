<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_user_person_AddFav" %>
<% Page_Loaded() %>
