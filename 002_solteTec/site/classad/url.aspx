<%@ Page Language="VB" %>
<% Dim u As String = "" & DBMS.ExecScalar("select url from Asean_classad where adid=" & Val(Request.QueryString("id")))
DBMS.Close()
Response.Redirect(If(u = "", "index.aspx", u)) %>
