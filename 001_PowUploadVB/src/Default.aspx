<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Default.aspx.vb" Inherits="PowUploadVB._Default" %>
<html>
<head><title>Upload samples</title></head>
<body>
<h3>Upload samples</h3>
<ul>
<li><a href="Simpleupload.htm">Simple upload</a></li>
<li><a href="Singlepageupload.aspx">Single page upload</a></li>
<li><a href="Multiplefilesupload.htm">Multiple files upload with a progress window</a></li>
<li><a href="Replace_Code.htm">Upload without overwriting</a></li>
</ul>
<form action="Download.aspx" method="get">
Download (full path of a file in UploadedFiles): <input type="text" name="filepath" size="60">
<input type="checkbox" name="todo" value="view">view in the browser
<input type="submit" value="Download">
</form>
</body>
</html>
