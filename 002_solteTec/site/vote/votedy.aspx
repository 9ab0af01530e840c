<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Vote_votedy" %>
