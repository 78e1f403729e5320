<%@ Page language="vb" AutoEventWireup="false" Codebehind="resize.aspx.vb" Inherits="ImageProc.Resize" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN" >
<html>
	<head>
		<title>Resize image</title>
	</head>
	<body bgColor="silver" leftMargin="0" background="images/gradient.gif" topMargin="0">
		<form name="f2" action="resize.aspx" encType="multipart/form-data" method="post" runat="server">
			<input type="file" name="file1"> <input id="btnUploadFile" type="button" value="Upload image" runat="server">
			<input type="hidden" name="IMGPATH" value="<%= IMGPATH %>">
			<div id="resizesh" style=" WIDTH: 400px; FONT: 11px verdana; POSITION: absolute; HEIGHT: 300px; LEFT: 17px; TOP: 132px">
				<table width="853" height="199" align="left">
					<tbody>
						<tr>
							<td></p>
        </p>
        Стандартная уменшалка yet huh?
        <select id="ratio" name="ratio" style=" WIDTH: 90px; BACKGROUND-COLOR: gainsboro" runat="server">
									<option value="50">50%</option>
									<option selected value="35">35%</option>
									<option value="25">25%</option>
									<option value="15">15%</option>
									<option value="10">10%</option>
									<option value="5">5%</option>
								</select>.</td>
						</tr>
						<tr>
							<td>Add Shade&nbsp;
								<input id="shade" type="checkbox" value="1" name="shade" runat="server">. (change image background 
								to make it look dimensional)</td>
						</tr>
					</tbody></table>
				<p>
					<input id="btnMake" style=" WIDTH: 128px" type="button" value="Make thumbnail" name="btnMake"
						runat="server"></p>
				<p><img src="<%= IMGPATH %>?<%= Rand.Next() %>"> <img src="<%= THUMBIMGPATH %>?<%= Rand.Next() %>"></p>
			</div></form>
	</body>
</html>
