Imports System.Drawing.Imaging

''' <summary>
''' Fixture that starts the image-processing sample site from its folder under Root. The base
''' constructor returns only once the index page answers.
''' </summary>
Public Class ImageSite
    Inherits Site
    Public Sub New()
        MyBase.New("002_ImageProc/src")
    End Sub
End Class

''' <summary>
''' xUnit builds one ImageSite for all tests in this class and disposes it after them. Every test
''' therefore talks to the same running server and writes to the same UploadedFiles folder, so
''' output file names must not clash between tests.
''' </summary>
Public Class ImageProcTests
    Implements IClassFixture(Of ImageSite)

    Private ReadOnly site As Site

    Public Sub New(ByVal site As ImageSite)
        Me.site = site
    End Sub

    Private Function Written(ByVal name As String) As Bitmap
        ' Reads the whole file into memory first, so the Bitmap holds no handle on the file. A
        ' later post can then overwrite it, as the resize test does with thumb_land.jpg.
        Return New Bitmap(New MemoryStream(File.ReadAllBytes(Path.Combine(site.Folder, "UploadedFiles", name))))
    End Function

    ''' <summary>A black image of 100 x 80 in the format, as the chars of its bytes.</summary>
    Private Shared Function BlackImage(ByVal format As ImageFormat) As String
        Dim image As New Bitmap(100, 80)
        Graphics.FromImage(image).Clear(Color.Black)
        Dim data As New MemoryStream()
        image.Save(data, format)
        ' Site.Post turns the string back into bytes with the same code page 28591, so the image
        ' bytes reach the server unchanged.
        Return Encoding.GetEncoding(28591).GetString(data.ToArray())
    End Function

    <Fact>
    Public Sub IndexLinksTheFiveToolPages()
        Dim page As String = site.Get("")
        For Each link As String In {"convert.aspx", "cutregion.aspx", "resize.aspx", "watermark.aspx", "Our_AddProperties.aspx"}
            ' Matches the exact double-quoted href, so a link quoted any other way fails the test.
            Assert.Contains("href=""" & link & """", page)
        Next
    End Sub

    <Fact>
    Public Sub EachToolPageUploadsAnImageAndShowsIt()
        For Each page As String In {"convert.aspx", "cutregion.aspx", "resize.aspx", "watermark.aspx", "Our_AddProperties.aspx"}
            ' One name per page, such as up_resize.aspx.png, keeps each page's upload from
            ' overwriting another's.
            Dim name As String = "up_" & page & ".png"
            Dim result As String = site.PostBack(page, "btnUploadFile", F("file1", name, BlackImage(ImageFormat.Png)))
            ' The page keeps the uploaded path in the hidden IMGPATH field. The other tests post
            ' that field themselves rather than uploading first.
            Assert.Contains("<input type=""hidden"" name=""IMGPATH"" value=""UploadedFiles/" & name & """>", result)
            Assert.Contains("<img src=""UploadedFiles/" & name & "?", result)
            Assert.Equal(New Size(100, 80), Written(name).Size)
            ' A text file is refused: the page falls back to the default images/land.jpg, and the
            ' next check makes sure nothing was saved under the text file's name.
            Assert.Contains("name=""IMGPATH"" value=""images/land.jpg""", site.PostBack(page, "btnUploadFile", F("file1", page & ".txt", "text")))
            Assert.False(File.Exists(Path.Combine(site.Folder, "UploadedFiles", page & ".txt")))
        Next
    End Sub

    <Fact>
    Public Sub ConvertWritesTheImageInTheChosenFormat()
        Dim page As String = site.PostBack("convert.aspx", "btnConvert", F("IMGPATH", "images/land.jpg"), F("convertto", "bmp"))
        Assert.Contains("<img src=""UploadedFiles/converted_land.jpg.bmp?", page)
        ' Compares the decoded format GUID rather than the extension, so a file merely named .bmp
        ' would fail.
        Assert.Equal(ImageFormat.Bmp.Guid, Written("converted_land.jpg.bmp").RawFormat.Guid)
    End Sub

    <Fact>
    Public Sub ConvertRefusesAnImageOutsideTheSite()
        ' The path climbs two folders above the site. The page must refuse it and leave no
        ' converted copy behind.
        Dim page As String = site.PostBack("convert.aspx", "btnConvert", F("IMGPATH", "../../README.md"), F("convertto", "gif"))
        Assert.Contains("Invalid image path", page)
        Assert.False(File.Exists(Path.Combine(site.Folder, "UploadedFiles", "converted_README.md.gif")))
    End Sub

    <Fact>
    Public Sub CutRegionWritesTheRegion()
        Dim page As String = site.PostBack("cutregion.aspx", "btnCut", F("IMGPATH", "images/land.jpg"), F("reg_x", "10"), F("reg_y", "20"), F("reg_w", "50"), F("reg_h", "40"))
        ' Here the src attribute is expected without quotes.
        Assert.Contains("src=UploadedFiles/region_land.jpg", page)
        ' The written size must equal reg_w by reg_h, 50 by 40; the offset 10, 20 only places the
        ' region.
        Assert.Equal(New Size(50, 40), Written("region_land.jpg").Size)
    End Sub

    <Fact>
    Public Sub ResizeMakesAThumbnailWithOrWithoutTheShade()
        site.PostBack("resize.aspx", "btnMake", F("IMGPATH", "images/land.jpg"), F("ratio", "50"))
        ' Both posts write thumb_land.jpg, so each size must be read before the next post replaces
        ' the file.
        Assert.Equal(New Size(200, 150), Written("thumb_land.jpg").Size)
        site.PostBack("resize.aspx", "btnMake", F("IMGPATH", "images/land.jpg"), F("ratio", "25"), F("shade", "1"))
        ' If the size followed the ratio alone, 25 would give 100 x 75, half of the 200 x 150 at
        ' 50. The expected 110 x 85 is 10 pixels larger each way with the shade.
        Assert.Equal(New Size(110, 85), Written("thumb_land.jpg").Size)
    End Sub

    <Fact>
    Public Sub WatermarkDrawsTheTextOrTheLogo()
        site.PostBack("watermark.aspx", "btnAdd", F("IMGPATH", "images/land.jpg"), F("marktype", "text"), F("marktext", "MARK"), F("alpha", "255"))
        Dim marked As Bitmap = Written("water_land.jpg")
        ' Pixel (5, 5) must stay above 0.9 on the 0 to 1 scale of GetBrightness.
        Assert.True(marked.GetPixel(5, 5).GetBrightness() > 0.9)
        ' Starting at 1, the highest brightness, Math.Min ends with the darkest pixel of row 40
        ' between x 30 and 80, where the text must show.
        Dim darkest As Single = 1
        For x As Integer = 30 To 80
            darkest = Math.Min(darkest, marked.GetPixel(x, 40).GetBrightness())
        Next
        Assert.True(darkest < 0.5)

        ' An all-black PNG is uploaded so the background and the logo can be told apart by exact
        ' colour.
        site.PostBack("watermark.aspx", "btnUploadFile", F("file1", "dark.png", BlackImage(ImageFormat.Png)))
        site.PostBack("watermark.aspx", "btnAdd", F("IMGPATH", "UploadedFiles/dark.png"), F("marktype", "image"), F("alpha", "255"))
        Dim logo As Bitmap = Written("water_dark.png")
        ' Pixel (10, 10) must keep the black background, while (40, 40) must be exactly white from
        ' the logo.
        Assert.Equal(Color.Black.ToArgb(), logo.GetPixel(10, 10).ToArgb())
        Assert.Equal(Color.White.ToArgb(), logo.GetPixel(40, 40).ToArgb())

        ' A GIF is checked too: on a black background the text must raise brightness above 0.5,
        ' the reverse of the photo check.
        site.PostBack("watermark.aspx", "btnUploadFile", F("file1", "dark.gif", BlackImage(ImageFormat.Gif)))
        site.PostBack("watermark.aspx", "btnAdd", F("IMGPATH", "UploadedFiles/dark.gif"), F("marktype", "text"), F("marktext", "MARK"), F("alpha", "255"))
        Dim gif As Bitmap = Written("water_dark.gif")
        ' Starting at 0, Math.Max ends with the brightest pixel seen on the row.
        Dim brightest As Single = 0
        For x As Integer = 30 To 80
            brightest = Math.Max(brightest, gif.GetPixel(x, 40).GetBrightness())
        Next
        Assert.True(brightest > 0.5)
    End Sub

    <Fact>
    Public Sub PropertiesAreReadAndACopyIsWrittenWithNewOnes()
        Dim page As String = site.Get("Our_AddProperties.aspx")
        ' On a plain GET the form is filled from the properties already stored in images/land.jpg.
        ' Each value is matched only up to its start.
        Assert.Contains("name=""txtTitle"" id=""txtTitle"" type=""text"" value=""Land", page)
        Assert.Contains("name=""txtAuthor"" id=""txtAuthor"" type=""text"" value=""PowUpload samples", page)
        ' At least one id entry must be listed on the page.
        Assert.Contains("id:&nbsp;", page)
        page = site.PostBack("Our_AddProperties.aspx", "btnSetProps", F("IMGPATH", "images/land.jpg"), F("txtTitle", "New title"), F("txtComments", "c"), F("txtAuthor", "a"), F("txtKeywords", "k"), F("txtSubject", "s"))
        Assert.Contains("<img src=""UploadedFiles/withprops_land.jpg?", page)
        ' The copy must keep the JPEG format of its source.
        Assert.Equal(ImageFormat.Jpeg.Guid, Written("withprops_land.jpg").RawFormat.Guid)
        ' A freshly drawn BMP serves as a second source; setting properties on it must still
        ' produce withprops_plain.bmp.
        site.PostBack("Our_AddProperties.aspx", "btnUploadFile", F("file1", "plain.bmp", BlackImage(ImageFormat.Bmp)))
        page = site.PostBack("Our_AddProperties.aspx", "btnSetProps", F("IMGPATH", "UploadedFiles/plain.bmp"), F("txtTitle", "t"), F("txtComments", "c"), F("txtAuthor", "a"), F("txtKeywords", "k"), F("txtSubject", "s"))
        Assert.Contains("<img src=""UploadedFiles/withprops_plain.bmp?", page)
    End Sub
End Class
