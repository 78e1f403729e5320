<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Progress.aspx.vb" Inherits="PowUploadVB.Progress" %>
<html>
<head><title>Upload progress</title><%= metaRefresh %></head>
<body>
<%= closeScript %>
Uploaded: <%= PercentDone %>%
<table width="300" border="1" cellspacing="0" cellpadding="0"><tr><td><table width="<%= ProgressWidth %>" bgcolor="navy"><tr><td>&nbsp;</td></tr></table></td></tr></table>
</body>
</html>
