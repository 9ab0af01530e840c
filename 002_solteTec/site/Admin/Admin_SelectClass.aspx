<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Admin_SelectClass" %>
<html>
<head><title>选择分类</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="Label1" runat="server" Text="选择分类（可多选）：" /><br />
<asp:ListBox ID="lstClasses" runat="server" SelectionMode="Multiple" Rows="20" /><br />
<asp:Button ID="btnOK" runat="server" Text="确定" />
</form>
</body>
</html>
