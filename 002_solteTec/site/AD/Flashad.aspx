<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.AD_Flashad" %>
<% If Not Rsad.EOF Then %>
<table><tr>
<% For n As Integer = 1 To 5
     Dim pic As String = "" & Rsad("picurl0" & n).Value
     If pic <> "" Then %>
<td><a href="<%= Rsad("httpurl0" & n).Value %>" target="_blank"><img src="<%= pic %>" alt="<%= Server.HtmlEncode("" & Rsad("shuomin0" & n).Value) %>" border="0" /></a><br /><%= Server.HtmlEncode("" & Rsad("shuomin0" & n).Value) %></td>
<% End If
   Next %>
</tr></table>
<% End If %>
<% Page_Loaded() %>
