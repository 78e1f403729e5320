<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Singlepageupload.aspx.vb" Inherits="PowUploadVB.Singlepageupload" %>
<html>
<head><title>Single page upload</title></head>
<body>
<form action="Singlepageupload.aspx" method="post" enctype="multipart/form-data">
<input type="file" name="file1">
<input type="submit" value="Upload">
</form>
<asp:Literal id="Result" runat="server" />
<a href="Default.aspx">Back</a>
</body>
</html>
