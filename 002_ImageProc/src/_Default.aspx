<%@ Page Language="vb" AutoEventWireup="false" Codebehind="_Default.aspx.vb" Inherits="ImageProc._Default" %>
<html>
<head><title>Image processing</title></head>
<body>
<h3>Image processing</h3>
<ul>
<li><a href="convert.aspx">Convert to a different format</a></li>
<li><a href="cutregion.aspx">Cut a region</a></li>
<li><a href="resize.aspx">Make a thumbnail</a></li>
<li><a href="watermark.aspx">Add a watermark</a></li>
<li><a href="Our_AddProperties.aspx">Image properties</a></li>
</ul>
</body>
</html>
