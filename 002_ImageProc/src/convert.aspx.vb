Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace ImageProc
''' <summary>
''' Re-encodes an image in the format named by the form field convertto and saves it under
''' UploadedFiles. Upload and conversion arrive on separate posts, so the source path comes back in
''' the form field IMGPATH.
''' </summary>
Public Class _Convert
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Protected convertto As System.Web.UI.HtmlControls.HtmlSelect

    Protected WithEvents btnConvert As System.Web.UI.HtmlControls.HtmlInputButton
    Protected IMGPATH As String = "images/land.jpg"
    ''' <summary>
    ''' These paths are relative to the page folder, and the handlers replace the defaults once an
    ''' upload or conversion succeeds.
    ''' </summary>
    Protected CONVIMGPATH As String = "images/spacer.gif"
    Protected WithEvents btnUploadFile As System.Web.UI.HtmlControls.HtmlInputButton

    Protected Rand As New Random
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub btnUploadFile_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUploadFile.ServerClick
        Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"
        Dim PU As New ElementIT.PowUpload.Upload
        If PU.Files.Count > 0 Then
            With PU.Files.Item("file1")
                ' The check ignores case. Any other extension ends the handler without saving
                ' anything or changing IMGPATH.
                If Array.IndexOf(New String() {".jpg", ".jpeg", ".gif", ".png", ".bmp"}, Path.GetExtension(.SafeFileName).ToLower()) < 0 Then Exit Sub
                .SaveAs(uploadpath + .SafeFileName, True)
                IMGPATH = "UploadedFiles/" + .SafeFileName
            End With
        End If
    End Sub

    Private Sub btnConvert_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.ServerClick

        ' An empty or missing field skips the conversion and leaves the default paths in place.
        If Not Request.Form("IMGPATH") = "" Then
            IMGPATH = Request.Form("IMGPATH")
            Dim convname As String

            Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"
            ' Example: "UploadedFiles/land.jpg" with "png" gives "converted_land.jpg.png".
            convname = "converted_" & System.IO.Path.GetFileName(IMGPATH) & "." & Request.Form("convertto")

            Dim b As Image
            ' Image.FromFile holds the file open until Dispose, so b is released right after Save.
            b = System.Drawing.Image.FromFile(GetPathInside(Server.MapPath(""), IMGPATH.Replace("/", "\")))
            b.Save(GetPathInside(uploadpath, convname), ParseImageFormat(Request.Form("convertto")))
            b.Dispose()

            CONVIMGPATH = "UploadedFiles/" + convname
        End If

    End Sub

    ''' <summary>
    ''' Resolves relPath under baseDir and throws HTTP 400 if the result lies outside it.
    ''' GetFullPath collapses "..", and Combine returns a rooted relPath as it is, so the
    ''' case-insensitive prefix test sees both cases. Example: base "C:\web\app" with "..\x.jpg"
    ''' gives "C:\web\x.jpg", which lacks the prefix "C:\web\app\", so it throws.
    ''' </summary>
    Private Function GetPathInside(ByVal baseDir As String, ByVal relPath As String) As String
        Dim root As String = Path.GetFullPath(baseDir)
        ' The trailing separator stops "C:\web\app2" from matching "C:\web\app".
        If Not root.EndsWith(Path.DirectorySeparatorChar) Then root = root & Path.DirectorySeparatorChar
        Dim full As String = Path.GetFullPath(Path.Combine(root, relPath))
        If String.Compare(full, 0, root, 0, root.Length, True) <> 0 Then
            Throw New System.Web.HttpException(400, "Invalid image path")
        End If
        Return full
    End Function

    ''' <summary>
    ''' Names are matched without case. The pairs "jpeg"/"jpg" and "ico"/"icon" map alike, and
    ''' unknown names fall back to Jpeg.
    ''' </summary>
    Private Function ParseImageFormat(ByVal type As String) As System.Drawing.Imaging.ImageFormat
        Select Case type.ToLower
            Case "jpg"
                Return ImageFormat.Jpeg
            Case "jpeg"
                Return ImageFormat.Jpeg
            Case "bmp"
                Return ImageFormat.Bmp
            Case "gif"
                Return ImageFormat.Gif
            Case "png"
                Return ImageFormat.Png
            Case "tiff"
                Return ImageFormat.Tiff
            Case "wmf"
                Return ImageFormat.Wmf
            Case "emf"
                Return ImageFormat.Emf
            Case "icon"
                Return ImageFormat.Icon
            Case "ico"
                Return ImageFormat.Icon
            Case "exif"
                Return ImageFormat.Exif
            Case Else
                Return ImageFormat.Jpeg
        End Select
    End Function


End Class
End Namespace
