Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace ImageProc
''' <summary>
''' Stamps either a logo image or a semi-transparent text label at offset 30, 30 on a copy of an
''' image. It saves the result under UploadedFiles as "water_" plus the source name.
''' </summary>
Public Class Watermark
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

    Protected marktype As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected marktext As System.Web.UI.HtmlControls.HtmlInputText
    Protected alpha As System.Web.UI.HtmlControls.HtmlSelect

    Protected marktype2 As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected IMGPATH As String = "images/land.jpg"
    Protected IMGWITHMARKPATH As String = "images/spacer.gif"
    Protected WithEvents btnUploadFile As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnAdd As System.Web.UI.HtmlControls.HtmlInputButton


    Protected Rand As New Random
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub btnUploadFile_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUploadFile.ServerClick
        Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"
        Dim PU As New ElementIT.PowUpload.Upload
        If PU.Files.Count > 0 Then
            With PU.Files.Item("file1")
                ' Only the five listed extensions, matched without case, are saved. Other files
                ' leave IMGPATH at its default.
                If Array.IndexOf(New String() {".jpg", ".jpeg", ".gif", ".png", ".bmp"}, Path.GetExtension(.SafeFileName).ToLower()) < 0 Then Exit Sub
                .SaveAs(uploadpath + .SafeFileName, True)
                IMGPATH = "UploadedFiles/" + .SafeFileName
            End With
        End If
    End Sub

    Private Sub btnAdd_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.ServerClick
        If Not Request.Form("IMGPATH") = "" Then
            IMGPATH = Request.Form("IMGPATH")


            Dim uploadpath As String = Server.MapPath("") & "\UploadedFiles\"
            Dim b As Bitmap
            ' A copy in 32 bits a pixel: Graphics can't draw on an indexed image such as a GIF
            Dim source As Image = Image.FromFile(GetPathInside(Server.MapPath(""), IMGPATH.Replace("/", "\")))
            b = New Bitmap(source)
            source.Dispose()

            Dim g As Graphics = Graphics.FromImage(b)
            ' A marktype other than "image" or "text" adds no mark, so the copy is saved
            ' unchanged.
            If Request.Form("marktype") = "image" Then
                Dim BM As New Bitmap(Path.GetFullPath(Server.MapPath("") & "\images\logo.gif"))
                ' The logo is drawn at its own size and at full opacity. The alpha field is used
                ' only for text.
                g.DrawImage(BM, 30, 30)
            ElseIf Request.Form("marktype") = "text" Then


                Dim markFont As New Font("Verdana", 14, FontStyle.Bold)
                Dim Mtext As String = Request.Form("marktext")

                If Mtext = "" Then
                    Mtext = "Enter some text in textbox"
                End If

                ' Byte.Parse accepts 0 to 255 and throws on anything else or on a missing field. A
                ' value of 0 makes the text invisible, and 255 makes it fully opaque.
                Dim markAlpha As Byte = Byte.Parse(Request.Form("alpha"))

                ' The label bitmap is sized from the text as measured with the same font, rounded
                ' to whole pixels by CInt.
                Dim z As SizeF = g.MeasureString(Mtext, markFont)
                Dim textBMP As New Bitmap(CInt(z.Width), CInt(z.Height))
                Dim g2 As Graphics = Graphics.FromImage(textBMP)

                ' Black is drawn first at (2, 2), then beige at (0, 0) over it, which leaves a
                ' dark shadow below and to the right of the text.
                g2.DrawString(Mtext, markFont, New SolidBrush(Color.Black), 2, 2)
                g2.DrawString(Mtext, markFont, New SolidBrush(Color.Beige), 0, 0)

                DrawWatermark(textBMP, b, 30, 30, markAlpha)


            End If

            ' The format follows the source extension, so "land.jpg" gives "water_land.jpg"
            ' written as JPEG.
            b.Save(Path.GetFullPath(uploadpath & "water_" & System.IO.Path.GetFileName(IMGPATH)), GetImageFormat(IMGPATH))

            IMGWITHMARKPATH = "UploadedFiles/" + "water_" & System.IO.Path.GetFileName(IMGPATH)

        End If

    End Sub
    ''' <summary>
    ''' Rewrites the alpha of the label's pixels, then draws the label onto result_bm at (x, y).
    ''' Pixels equal to 0,0,0,0, the untouched background of a new bitmap, are skipped and stay
    ''' transparent. Every other pixel keeps its colour but takes alphaValue, including partly
    ''' transparent edge pixels. Example: with alpha 128, beige (255, 245, 245, 220) becomes (128,
    ''' 245, 245, 220) and blends half with the picture.
    ''' </summary>
    Private Sub DrawWatermark(ByRef watermark_bm As Bitmap, ByRef result_bm As Bitmap, ByVal x As Integer, ByVal y As Integer, ByVal alphaValue As Byte)
        Dim xx As Integer
        Dim yy As Integer


        ' GetPixel and SetPixel visit the label one pixel at a time, so the cost grows with its
        ' width times its height.
        For yy = 0 To watermark_bm.Height - 1

            For xx = 0 To watermark_bm.Width - 1
                Dim p As Color = watermark_bm.GetPixel(xx, yy)
                If (p.A <> 0) Or (p.R <> 0) Or (p.G <> 0) Or (p.B <> 0) Then
                    Call watermark_bm.SetPixel(xx, yy, Color.FromArgb(alphaValue, p.R, p.G, p.B))

                End If

            Next

        Next
        Dim g As Graphics = Graphics.FromImage(result_bm)
        g.DrawImage(watermark_bm, x, y)

    End Sub

    ''' <summary>
    ''' Throws HTTP 400 unless relPath, after ".." is resolved, lies inside baseDir. The decision
    ''' rests on the appended separator and a prefix test that ignores case.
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
    ''' Picks the encoder by the lower-cased extension and falls back to Jpeg for any other
    ''' extension.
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
