Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Namespace ImageProc

''' <summary>
''' Copies a rectangle, given by the form fields reg_x, reg_y, reg_w and reg_h, out of an image. It
''' saves the result under UploadedFiles as "region_" plus the source file name, in the format
''' implied by the source extension.
''' </summary>
Public Class CutRegion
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

    Protected IMGPATH As String = "images/land.jpg"
    Protected CUTEDIMGPATH As String = "images/spacer.gif"
    Protected WithEvents btnUploadFile As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnCut As System.Web.UI.HtmlControls.HtmlInputButton

    Protected Rand As New Random
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub btnUploadFile_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUploadFile.ServerClick
        Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"
        Dim PU As New ElementIT.PowUpload.Upload
        If PU.Files.Count > 0 Then
            With PU.Files.Item("file1")
                ' Only these five extensions, compared without case, are saved. Otherwise the
                ' handler returns with IMGPATH unchanged.
                If Array.IndexOf(New String() {".jpg", ".jpeg", ".gif", ".png", ".bmp"}, Path.GetExtension(.SafeFileName).ToLower()) < 0 Then Exit Sub
                .SaveAs(uploadpath + .SafeFileName, True)
                IMGPATH = "UploadedFiles/" + .SafeFileName
            End With
        End If
    End Sub

    Private Sub btnCut_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCut.ServerClick

        If Not Request.Form("IMGPATH") = "" Then
            IMGPATH = Request.Form("IMGPATH")

            Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"
            Dim cuttedname As String
            cuttedname = "region_" & System.IO.Path.GetFileName(IMGPATH)

            Dim reg_x, reg_y, reg_w, reg_h As Integer
            Dim g As Graphics
            Dim b As Bitmap
            ' Int32.Parse throws on a missing or non-numeric field, so all four coordinates must
            ' be posted.
            reg_x = Int32.Parse(Request.Form("reg_x"))
            reg_y = Int32.Parse(Request.Form("reg_y"))
            reg_w = Int32.Parse(Request.Form("reg_w"))
            reg_h = Int32.Parse(Request.Form("reg_h"))
            b = New Bitmap(GetPathInside(Server.MapPath(""), IMGPATH.Replace("/", "\")))

            Dim region As New Rectangle(reg_x, reg_y, reg_w, reg_h)

            ' The new bitmap is exactly the size of the region. A zero or negative width or height
            ' makes this constructor throw.
            Dim newImage As Bitmap = New Bitmap(region.Width, region.Height)
            g = Graphics.FromImage(newImage)
            ' Copies the source pixels inside region to the top left of newImage. Example: region
            ' (10, 20, 100, 50) yields a 100 by 50 image made of source columns 10 to 109 and rows
            ' 20 to 69. Parts of the region beyond the source stay transparent.
            g.DrawImage(b, 0, 0, region, GraphicsUnit.Pixel)
            ' The output keeps the source's name and format. For example, "UploadedFiles/land.jpg"
            ' becomes "region_land.jpg", written as JPEG.
            newImage.Save(Path.GetFullPath(uploadpath & cuttedname), GetImageFormat(IMGPATH))
            g.Dispose()
            newImage.Dispose()
            b.Dispose()
            CUTEDIMGPATH = "UploadedFiles/" + cuttedname

        End If

    End Sub
    ''' <summary>
    ''' Throws HTTP 400 unless relPath, after GetFullPath collapses "..", lies under baseDir. The
    ''' appended separator stops a sibling such as "app2" from matching "app".
    ''' </summary>
    Private Function GetPathInside(ByVal baseDir As String, ByVal relPath As String) As String
        Dim root As String = Path.GetFullPath(baseDir)
        If Not root.EndsWith(Path.DirectorySeparatorChar) Then root = root & Path.DirectorySeparatorChar
        Dim full As String = Path.GetFullPath(Path.Combine(root, relPath))
        If String.Compare(full, 0, root, 0, root.Length, True) <> 0 Then
            Throw New System.Web.HttpException(400, "Invalid image path")
        End If
        Return full
    End Function

    ''' <summary>
    ''' Picks the encoder from the extension, ignoring case. Anything other than the five listed
    ''' extensions, including no extension at all, gives Jpeg.
    ''' </summary>
    Private Function GetImageFormat(ByRef filename As String) As System.Drawing.Imaging.ImageFormat
        Dim fileext As String = System.IO.Path.GetExtension(filename).ToLower()

        Select Case fileext
            Case ".jpg" : Return ImageFormat.Jpeg
            Case ".bmp" : Return ImageFormat.Bmp
            Case ".gif" : Return ImageFormat.Gif
            Case ".png" : Return ImageFormat.Png
            Case ".jpeg" : Return ImageFormat.Jpeg
            Case Else : Return ImageFormat.Jpeg
        End Select
    End Function


End Class
End Namespace
