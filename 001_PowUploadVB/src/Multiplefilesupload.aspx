<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Multiplefilesupload.aspx.vb" Inherits="PowUploadVB.Multiplefilesupload" %>
<html>
<head><title>Multiple files upload</title></head>
<body>
<asp:Literal id="Result" runat="server" />
<a href="Default.aspx">Back</a>
</body>
</html>
