<%@ Page Language="VB" AutoEventWireup="false" Inherits="solteTec.upload_imageShowload" %>
<html>
<head><title>上传图片</title></head>
<body>
<form id="form1" runat="server" enctype="multipart/form-data">
<asp:FileUpload ID="file1" runat="server" />
<asp:Button ID="btnUpload" runat="server" Text="上传" />
</form>
</body>
</html>
<% Page_Loaded() %>
