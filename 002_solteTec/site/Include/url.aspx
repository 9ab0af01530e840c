<%@ Page Language="VB" %>
<% Response.Redirect("" & Request.QueryString("url")) %>
