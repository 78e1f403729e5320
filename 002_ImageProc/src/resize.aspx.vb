Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace ImageProc
''' <summary>
''' Builds a scaled copy of an image at the percentage posted in the form field ratio, optionally
''' with a 10-pixel drop shadow. It saves the result under UploadedFiles as "thumb_" plus the source
''' name.
''' </summary>
Public Class Resize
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

    Protected ratio As System.Web.UI.HtmlControls.HtmlSelect

    Protected IMGPATH As String = "images/land.jpg"
    Protected THUMBIMGPATH As String = "images/spacer.gif"
    Protected WithEvents btnUploadFile As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnMake As System.Web.UI.HtmlControls.HtmlInputButton
    Protected shade As System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected Rand As New Random
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub
    Private Sub btnUploadFile_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUploadFile.ServerClick
        Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"
        Dim PU As New ElementIT.PowUpload.Upload
        If PU.Files.Count > 0 Then
            With PU.Files.Item("file1")
                ' Extensions are compared without case. A file with any other extension is not
                ' saved, and IMGPATH keeps its default.
                If Array.IndexOf(New String() {".jpg", ".jpeg", ".gif", ".png", ".bmp"}, Path.GetExtension(.SafeFileName).ToLower()) < 0 Then Exit Sub
                .SaveAs(uploadpath + .SafeFileName, True)
                IMGPATH = "UploadedFiles/" + .SafeFileName
            End With
        End If
    End Sub

    Private Sub btnMake_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMake.ServerClick
        Dim b As Bitmap
        If Not Request.Form("IMGPATH") = "" Then
            IMGPATH = Request.Form("IMGPATH")
            Dim thumbname As String
            Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"

            Dim myCallback As Image.GetThumbnailImageAbort = New Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
            ' The field holds a percentage, so "50" gives 0.5. Double.Parse throws if the field is
            ' missing or not a number.
            Dim ratio As Double = Double.Parse(Request.Form("ratio")) / 100

            thumbname = "thumb_" & System.IO.Path.GetFileName(IMGPATH)

            b = New Bitmap(GetPathInside(Server.MapPath(""), IMGPATH.Replace("/", "\")))

            'ADD shade
            Dim shadeadd_width As Integer = 0
            Dim shadeadd_height As Integer = 0
            ' The 10 extra pixels on the right and bottom leave room for the shade images that
            ' AddShade draws.
            If Request.Form("shade") = "1" Then
                shadeadd_width = 10
                shadeadd_height = 10
            End If

            ' Width and height are Doubles here and are converted to Integer, with halves rounded
            ' to even. Example: an 801 by 600 source at 0.5 gives 400.5 and 300, so the thumbnail
            ' is 400 by 300.
            Dim thumbimg As System.Drawing.Image = b.GetThumbnailImage(b.Width * ratio, b.Height * ratio, myCallback, IntPtr.Zero)
            ' With shade on, a 400 by 300 thumbnail gets a 410 by 310 canvas. The thumbnail is
            ' drawn at the top left, so the extra strip stays transparent until AddShade paints
            ' it.
            Dim thumbBmp As Bitmap = New Bitmap((thumbimg.Width + shadeadd_width), (thumbimg.Height + shadeadd_height))
            Dim g As Graphics = System.Drawing.Graphics.FromImage(thumbBmp)
            g.DrawImage(thumbimg, 0, 0, thumbimg.Width, thumbimg.Height)

            If Request.Form("shade") = "1" Then
                AddShade(thumbBmp)
            End If
            ' The thumbnail is saved under the source's extension, so a ".gif" source is written
            ' as GIF and an unknown extension as JPEG.
            thumbBmp.Save(Path.GetFullPath(uploadpath & thumbname), GetImageFormat(IMGPATH))
            b.Dispose()
            THUMBIMGPATH = "UploadedFiles/" + thumbname
        End If
    End Sub
    ''' <summary>
    ''' Returning False tells GDI+ not to abort the thumbnail.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Paints the shadow onto bmp in place, using five images from the page's images folder. The
    ''' right and bottom strips are stretched to bmp's full height and width. The three corner
    ''' pieces are drawn afterwards at their natural size, so they sit on top of the strip ends.
    ''' </summary>
    Private Sub AddShade(ByRef bmp As Bitmap)
        Dim g As Graphics = Graphics.FromImage(bmp)


        ' The right strip is anchored to the right edge and keeps its width, while its height is
        ' stretched to bmp.Height.
        Dim img_rightshade As System.Drawing.Image = System.Drawing.Image.FromFile(Path.GetFullPath(Server.MapPath("") & "\images\shade_right.gif"))
        g.DrawImage(img_rightshade, bmp.Width - img_rightshade.Width, 0, img_rightshade.Width, bmp.Height)

        Dim img_shade_bottom As System.Drawing.Image = System.Drawing.Image.FromFile(Path.GetFullPath(Server.MapPath("") & "\images\shade_bottom.gif"))
        g.DrawImage(img_shade_bottom, 0, bmp.Height - img_shade_bottom.Height, bmp.Width, img_shade_bottom.Height)

        Dim img_shade_right_top As System.Drawing.Image = System.Drawing.Image.FromFile(Path.GetFullPath(Server.MapPath("") & "\images\shade_right_top.gif"), False)
        g.DrawImage(img_shade_right_top, bmp.Width - img_shade_right_top.Width, 0, img_shade_right_top.Width, img_shade_right_top.Height)

        Dim img_shade_right_bottom As System.Drawing.Image = System.Drawing.Image.FromFile(Path.GetFullPath(Server.MapPath("") & "\images\shade_right_bottom.gif"))
        g.DrawImage(img_shade_right_bottom, bmp.Width - img_shade_right_bottom.Width, bmp.Height - img_shade_right_bottom.Height, img_shade_right_bottom.Width, img_shade_right_bottom.Height)

        ' The left-bottom piece covers the start of the bottom strip at the left corner.
        Dim img_left_bottom As System.Drawing.Image = System.Drawing.Image.FromFile(Path.GetFullPath(Server.MapPath("") & "\images\shade_left_bottom.gif"))
        g.DrawImage(img_left_bottom, 0, bmp.Height - img_left_bottom.Height, img_left_bottom.Width, img_left_bottom.Height)
        g.Dispose()
        img_rightshade.Dispose()
        img_shade_bottom.Dispose()
        img_shade_right_top.Dispose()
        img_shade_right_bottom.Dispose()
        img_left_bottom.Dispose()
    End Sub

    ''' <summary>
    ''' Throws HTTP 400 when relPath, once GetFullPath resolves "..", falls outside baseDir. The
    ''' comparison ignores case, and the added separator keeps a sibling folder whose name extends
    ''' baseDir's from matching.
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
    ''' Chooses the encoder by extension, ignoring case, with Jpeg as the fallback.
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
