<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Replace_Code.aspx.vb" Inherits="PowUploadVB.ReplaceCode" %>
<html>
<head><title>Upload without overwriting</title></head>
<body>
<asp:Literal id="Result" runat="server" />
<a href="Default.aspx">Back</a>
</body>
</html>
