<%@ Page Language="C#" AutoEventWireup="false" Codebehind="ReplaceCode.aspx.cs" Inherits="PowUploadCS.ReplaceCode" %>
<html>
<head><title>Upload without overwriting</title></head>
<body>
<asp:Literal id="Result" runat="server" />
<a href="_Default.aspx">Back</a>
</body>
</html>
