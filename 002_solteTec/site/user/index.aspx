<%@ Page Language="VB" Inherits="solteTec.user_index" %>
