<%@ Page Language="VB" Inherits="solteTec.JobLoginPage" %>
<%
Dim jobId As Integer = CInt(Val(Request.QueryString("id")))
If jobId > 0 Then DBMS.ExecCommand("insert into pfavorite (uname, fuid) values (?, ?)", PersonId, jobId)
DBMS.Close()
Response.Redirect("favorite.aspx")
%>
