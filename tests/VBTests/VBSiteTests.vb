''' <summary>
''' Tests the upload sample site over HTTP. VBSite starts the server once for the test class through
''' xUnit's class fixture, and each test posts multipart forms with Site.Post. Each test then checks
''' the returned HTML and the files found under UploadedFiles. All tests share one running server
''' and its upload folder, so each uses its own file names. Error responses still come back as text
''' through Post's error branch, so failing requests can be asserted on too.
''' </summary>
Public Class VBSite
    Inherits Site
    Public Sub New()
        MyBase.New("001_PowUploadVB/src")
    End Sub
End Class

Public Class VBSiteTests
    Implements IClassFixture(Of VBSite)

    Private ReadOnly site As Site

    Public Sub New(ByVal site As VBSite)
        Me.site = site
    End Sub

    <Fact>
    Public Sub IndexLinksEveryPage()
        Dim page As String = site.Get("")
        For Each link As String In {"Simpleupload.htm", "Singlepageupload.aspx", "Multiplefilesupload.htm", "Replace_Code.htm", "Download.aspx"}
            Assert.Contains(link, page)
        Next
    End Sub

    <Fact>
    Public Sub SimpleUploadSavesEachFileAndShowsTheComment()
        ' file2 is sent with an empty file name and no content, as a browser sends an unfilled
        ' input; the page must not report it.
        Dim page As String = site.Post("Simpleupload.aspx", F("file1", "simple.txt", "one"), F("file2", "", ""), F("comment", "a note"))
        Assert.Equal("one", site.Saved("simple.txt"))
        Assert.Contains("File field name in the form: <b>file1</b>", page)
        Assert.DoesNotContain("<b>file2</b>", page)
        Assert.Contains("Comment: <b>a note</b>", page)
        ' The ampersand in both the file name and the comment must come back HTML-encoded.
        page = site.Post("Simpleupload.aspx", F("file1", "Tom & Jerry.txt", "two"), F("comment", "Tom & Jerry"))
        Assert.Contains("File <b>Tom &amp; Jerry.txt</b> was uploaded", page)
        Assert.Contains("Comment: <b>Tom &amp; Jerry</b>", page)
        ' Get throws WebException on the 403 answer, and the status is read from its Response.
        Dim direct As WebException = Assert.Throws(Of WebException)(Function() site.Get("UploadedFiles/simple.txt"))
        Assert.Equal(HttpStatusCode.Forbidden, CType(direct.Response, HttpWebResponse).StatusCode)
    End Sub

    <Fact>
    Public Sub SinglePageUploadShowsTheFormThenTheResult()
        ' A plain GET must show only the form, with no result.
        Assert.DoesNotContain("was uploaded", site.Get("Singlepageupload.aspx"))
        Dim page As String = site.Post("Singlepageupload.aspx", F("file1", "single.txt", "two"))
        ' After the post, the form must still be present alongside the result.
        Assert.Contains("name=""file1""", page)
        Assert.Contains("File <b>single.txt</b> was uploaded successfully", page)
        Assert.Equal("two", site.Saved("single.txt"))
    End Sub

    <Fact>
    Public Sub MultipleFilesUploadAndItsProgressWindow()
        ' A random id keeps this upload's progress apart from any other.
        Dim id As String = Guid.NewGuid().ToString("N")
        Dim progress As String = site.Get("Progress.aspx?UploadID=" & id)
        ' Before any upload, the progress page must refresh itself every second and show a bar of
        ' width 1.
        Assert.Contains("content=""1;URL=Progress.aspx?UploadID=" & id & """", progress)
        Assert.Contains("<table width=""1""", progress)
        ' An id holding an encoded ampersand must be echoed back, still encoded, in the refresh
        ' URL.
        Assert.Contains("URL=Progress.aspx?UploadID=a%26b""", site.Get("Progress.aspx?UploadID=a%26b"))
        Dim page As String = site.Post("Multiplefilesupload.aspx?UploadID=" & id, F("file1", "multi1.txt", "3"), F("file2", "multi2.txt", "4"))
        Assert.Contains("File <b>multi1.txt</b> was uploaded successfully", page)
        Assert.Equal("4", site.Saved("multi2.txt"))
        ' After the upload with the same id, the page must close its window and show the full bar.
        progress = site.Get("Progress.aspx?UploadID=" & id)
        Assert.Contains("<script language='javascript'>top.close();</script>", progress)
        Assert.Contains("<table width=""100%""", progress)
    End Sub

    <Fact>
    Public Sub MultipleFilesUploadWithoutUploadIDShowsTheException()
        Dim page As String = site.Post("Multiplefilesupload.aspx", F("file1", "noid.txt", "5"))
        ' Without UploadID the page must report the exception and list no file name.
        Assert.Contains("Exception: The id parameter cannot be empty.", page)
        Assert.DoesNotContain("noid.txt", page)
    End Sub

    <Fact>
    Public Sub ReplaceCodeSavesTheFileUnderItsSafeName()
        Dim name As String = Guid.NewGuid().ToString("N") & ".txt"
        ' The name is sent as a full client path, and the file must be saved under its last part
        ' only.
        Assert.Contains("File was saved to the folder", site.Post("Replace_Code.aspx", F("file1", "/home/user/" & name, "six")))
        Assert.Equal("six", site.Saved(name))
    End Sub

    <Fact>
    Public Sub DownloadSendsOnlyFilesInsideUploadedFiles()
        site.Post("Simpleupload.aspx", F("file1", "down.txt", "seven"))
        Dim filePath As String = Path.Combine(site.Folder, "UploadedFiles", "down.txt")
        Dim client As New WebClient()
        Assert.Equal("seven", client.DownloadString(site.Url & "Download.aspx?todo=view&filepath=" & filePath))
        Assert.StartsWith("inline", client.ResponseHeaders("Content-Disposition"))
        client.DownloadString(site.Url & "Download.aspx?filepath=" & filePath)
        Assert.StartsWith("attachment", client.ResponseHeaders("Content-Disposition"))
        Dim config As String = Path.Combine(site.Folder, "Web.config")
        ' Web.config exists but lies outside UploadedFiles, so it must be reported as missing,
        ' with its path echoed back.
        Assert.Equal("File " & config & " not exists!", site.Get("Download.aspx?filepath=" & config))
        ' The plus sign decodes to a space and %26 to an ampersand, and the echoed name must be
        ' HTML-encoded.
        Assert.Equal("File A &amp; B.txt not exists!", site.Get("Download.aspx?filepath=A+%26+B.txt"))
    End Sub
End Class
