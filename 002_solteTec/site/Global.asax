<%@ Application Language="VB" Inherits="solteTec.Global_asax" %>
