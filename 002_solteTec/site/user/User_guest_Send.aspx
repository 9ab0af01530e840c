<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.user_User_guest_Send" %>
<html>
<head><title>发送留言</title></head>
<body>
<form id="Form1" runat="server" enctype="multipart/form-data">
<table>
<tr><td>收件人</td><td><input type="text" name="M_AcknowledgmentUserid" value="<%= Server.HtmlEncode("" & Request.QueryString("to")) %>" /></td></tr>
<tr><td>标题</td><td><input type="text" name="M_Title" /></td></tr>
<tr><td>内容</td><td><textarea name="M_Info" rows="8" cols="60"></textarea></td></tr>
<tr><td>附件</td><td><asp:FileUpload ID="fileA" runat="server" /><br /><asp:FileUpload ID="fileB" runat="server" /><br /><asp:FileUpload ID="fileC" runat="server" /></td></tr>
<tr><td></td><td><asp:Button ID="Submit" runat="server" Text="发送" /></td></tr>
</table>
</form>
</body>
</html>
<% Page_Loaded() %>
