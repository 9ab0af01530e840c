<%@ Page Language="VB" %>
<% Dim r = DBMS.ExecCommand("select url from Asean_classad where adid=?", Val(Request.QueryString("id")))
Dim u As String = If(r.EOF, "", "" & r("url").Value)
DBMS.Close()
Response.Redirect(If(u = "", "index.aspx", u)) %>
