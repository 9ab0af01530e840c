<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.Include_load" %>
<html>
<head><title>上传文件</title></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<input type="hidden" name="filelx" value="<%= Server.HtmlEncode("" & Request.QueryString("filelx")) %>" />
<input type="hidden" name="filePath" value="<%= Server.HtmlEncode("" & Request.QueryString("filePath")) %>" />
<input type="hidden" name="FormName" value="<%= Server.HtmlEncode("" & Request.QueryString("FormName")) %>" />
<input type="hidden" name="EditName" value="<%= Server.HtmlEncode("" & Request.QueryString("EditName")) %>" />
<input type="hidden" name="imgname" value="<%= Server.HtmlEncode("" & Request.QueryString("imgname")) %>" />
<asp:FileUpload ID="file1" runat="server" />
<asp:Button ID="Submit" runat="server" Text="上传" />
</form>
</body>
</html>
