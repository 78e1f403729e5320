<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Simpleupload.aspx.vb" Inherits="PowUploadVB.Simpleupload" %>
<html>
<head><title>Simple upload</title></head>
<body>
<asp:Literal id="Result" runat="server" />
<a href="Default.aspx">Back</a>
</body>
</html>
