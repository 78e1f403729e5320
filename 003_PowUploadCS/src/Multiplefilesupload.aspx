<%@ Page Language="C#" AutoEventWireup="false" Codebehind="Multiplefilesupload.aspx.cs" Inherits="PowUploadCS.Multiplefilesupload" %>
<html>
<head><title>Multiple files upload</title></head>
<body>
<asp:Literal id="Result" runat="server" />
<a href="_Default.aspx">Back</a>
</body>
</html>
