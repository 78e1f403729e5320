<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Our_AddProperties.aspx.vb" Inherits="ImageProc.AddProperties" %>
<html>
<head><title>Image properties</title></head>
<body>
<form action="Our_AddProperties.aspx" encType="multipart/form-data" method="post" runat="server">
<input type="file" name="file1"> <input id="btnUploadFile" type="button" value="Upload image" runat="server">
<input type="hidden" name="IMGPATH" value="<%= IMGPATH %>">
<p>Title <input id="txtTitle" type="text" runat="server"><br>
Comments <input id="txtComments" type="text" runat="server"><br>
Author <input id="txtAuthor" type="text" runat="server"><br>
Keywords <input id="txtKeywords" type="text" runat="server"><br>
Subject <input id="txtSubject" type="text" runat="server"><br>
<input id="btnSetProps" type="button" value="Save a copy with these properties" runat="server"></p>
<p><asp:Literal id="customProps" runat="server" /></p>
<p><img src="<%= IMGPATH %>?<%= Rand.Next() %>"> <img src="<%= IMGWITHPROPSPATH %>?<%= Rand.Next() %>"></p>
</form>
</body>
</html>
