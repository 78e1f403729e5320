<%@ Page language="vb" AutoEventWireup="false" Codebehind="watermark.aspx.vb" Inherits="ImageProc.Watermark" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN" >
<html>
	<head>
		<title>Watermark</title>
	</head>
	<body bgColor="silver" leftMargin="0" background="images/gradient.gif" topMargin="0">
		<form name="f1" action="watermark.aspx" encType="multipart/form-data" method="post" runat="server">
			<input type="file" name="file1"> <input id="btnUploadFile" type="button" value="Upload image" runat="server">
			<input type="hidden" name="IMGPATH" value="<%= IMGPATH %>">
			<div id="RESIZESH" style=" WIDTH: 400px; FONT: 11px verdana; POSITION: absolute; HEIGHT: 300px; LEFT: 17px; TOP: 132px">
				<table width="100%" height="100%">
					<tr>
						<td width="226" height="100%" valign="top"><input onclick="update()" type="radio" value="text" name="marktype" runat="server" id="marktype"
								checked>Text<br>
							<input id="marktext" type="text" style=" VERTICAL-ALIGN: middle; WIDTH: 194px; HEIGHT: 70px"
								name="txtcomment" runat="server"><br>
							<select id="alpha" style=" WIDTH: 67px; BACKGROUND-COLOR: gainsboro" onchange="update();"
								name="alpha" runat="server">
								<option value="255">100%</option>
								<option value="200">80%</option>
								<option value="150">60%</option>
								<option value="100">40%</option>
							</select><BR>
							<input id="marktype2" onclick="update()" type="radio" value="image" name="marktype" runat="server">image:
							<BR>
							<input id="btnAdd" style=" WIDTH: 108px; HEIGHT: 26px" type="button" value="Add WaterMark"
								name="btnAdd" runat="server"></td>
						<td width="385" height="100%">
							<img src="<%= IMGPATH %>?<%= Rand.Next() %>">
							<% response.write("<image id='myImage' src=" & imgwithmarkpath & "  border='0'>") %>
						</td>
					</tr>
				</table>
			</div>
		</form>
	</body>
</html>
