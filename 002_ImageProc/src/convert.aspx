<%@ Page language="vb" AutoEventWireup="false" Codebehind="convert.aspx.vb" Inherits="ImageProc._Convert" %>
<!DOCTYPE HTML PUBLIC "-//W3C//DTD HTML 4.0 Transitional//EN" >
<html>
	<head>
		<title>Convert to different format</title>
	</head>
	<body bgColor="silver" leftMargin="0" background="images/gradient.gif" topMargin="0">
		<form name="f4" action="convert.aspx" encType="multipart/form-data" method="post" runat="server">
			<input type="file" name="file1"> <input id="btnUploadFile" type="button" value="Upload image" runat="server">
			<input type="hidden" name="IMGPATH" value="<%= IMGPATH %>">
			<div id="resizesh" style=" WIDTH: 400px; FONT: 11px verdana; POSITION: absolute; HEIGHT: 300px; LEFT: 17px; TOP: 132px;width: 853px; height: 775px;">
				<table width="853" height="199" align="left">
					<tbody>
						<tr>
							<td></p>
        </p>
        Convert image into:
								<select id="convertto" name="convertto" style=" WIDTH: 45px; BACKGROUND-COLOR: gainsboro" runat="server">
									<option value="jpeg">jpeg</option>
									<option value="gif">gif</option>
									<option value="bmp">bmp</option>
								</select>format.
							</th></td>
						</tr></tbody></table>
				<p>
					<input id="btnConvert" style="width: 132px" type="button" value="Convert image" name="btnConvert"
						runat="server"></p>
				<p><img src="<%= IMGPATH %>?<%= Rand.Next() %>"> <img src="<%= CONVIMGPATH %>?<%= Rand.Next() %>"></p>
			</div>
		</form>
	</body>
</html>
