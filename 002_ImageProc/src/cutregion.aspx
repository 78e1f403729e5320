<%@ Page language="vb" AutoEventWireup="false" Codebehind="cutregion.aspx.vb" Inherits="ImageProc.CutRegion" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN" >
<html>
	<head>
		<title>Cut image region</title>
	</head>
	<body bgColor="silver" leftMargin="0" background="images/gradient.gif" topMargin="0">
		<form name="f3" action="cutregion.aspx" encType="multipart/form-data" method="post" runat="server">
			<input type="file" name="file1"> <input id="btnUploadFile" type="button" value="Upload image" runat="server">
			<input type="hidden" name="IMGPATH" value="<%= IMGPATH %>">
			<div id="RESIZESH" style=" WIDTH: 400px; FONT: 11px verdana; POSITION: absolute; HEIGHT: 300px; LEFT: 17px; TOP: 132px">
				<table width="614" height="100%" border="1">
					<tr>
						<td width="226" height="100%" valign="top"><p>
								<input id="btnCut" style=" WIDTH: 220px; HEIGHT: 28px" type="button" value="Cut region"
									name="btnCut" runat="server"></p>
							<p>Cutted image:</p>
							<% response.write("<image id='myImage' src=" & CUTEDIMGPATH & "  border='0'>") %>
						</td>
						<td width="385" height="100%">
							<p>x <input type="text" name="reg_x" value="0"> y <input type="text" name="reg_y" value="0">
								width <input type="text" name="reg_w" value="100"> height <input type="text" name="reg_h" value="100"></p>
							<p><img src="<%= IMGPATH %>?<%= Rand.Next() %>"></p>
						</td>
					</tr>
				</table>
			</div>
		</form>
	</body>
</html>
