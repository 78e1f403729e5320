<%@ Page Language="C#" AutoEventWireup="false" Codebehind="Simpleupload.aspx.cs" Inherits="PowUploadCS.Simpleupload" %>
<html>
<head><title>Simple upload</title></head>
<body>
<asp:Literal id="Result" runat="server" />
<a href="_Default.aspx">Back</a>
</body>
</html>
