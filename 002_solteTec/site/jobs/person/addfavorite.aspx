<%@ Page Language="VB" Inherits="solteTec.JobLoginPage" %>
<%
Dim jobId As Integer = CInt(Val(Request.QueryString("id")))
If jobId > 0 Then DBMS.ExecNonQuery("insert into pfavorite (uname, fuid) values ('" & Replace(PersonId, "'", "''") & "', '" & jobId & "')")
DBMS.Close()
Response.Redirect("favorite.aspx")
%>
