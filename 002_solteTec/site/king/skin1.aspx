<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.king_skin1" %>
<table>
<% Do While Not Rs.EOF %>
<tr><td><%= AppFun.GetCompanyHyperlink(CInt(Rs("M_Habitus").Value), CInt(Rs("id").Value), "" & Rs("C_userid").Value, "" & Rs("C_Name").Value) %></td></tr>
<% Rs.MoveNext() : Loop %>
</table>
<% Page_Loaded() %>
