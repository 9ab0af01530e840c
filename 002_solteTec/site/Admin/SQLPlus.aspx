<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_SQLPlus" %>
<html>
<head><title>SQL</title></head>
<body>
<form id="form1" runat="server">
<textarea id="TextArea1" runat="server" cols="80" rows="8"></textarea><br />
<asp:Button ID="btnSubmit" runat="server" Text="执行" /><br />
<asp:Label ID="lblMessage" runat="server" /><br />
<asp:GridView ID="GridView1" runat="server" />
</form>
</body>
</html>
