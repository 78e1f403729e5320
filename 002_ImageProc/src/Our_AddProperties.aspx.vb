Imports System.Drawing
Imports System.Text

Namespace ImageProc
''' <summary>
''' Shows and edits the title, comments, author, keywords and subject stored as property items in an
''' image, and lists every other property item as HTML text. On the first load, and after an upload,
''' ReadProperties opens the image on disk and fills the five text boxes and the literal. The upload
''' handler first points IMGPATH at the newly saved file. The set handler takes the posted image
''' path, writes the five box values back into the image as UTF-16 bytes, saves a copy prefixed
''' "withprops_" under UploadedFiles and records its path in IMGWITHPROPSPATH. Both path fields are
''' instance fields, so they start from their defaults on every request.
''' </summary>
Public Class AddProperties
    Inherits System.Web.UI.Page
    Protected customProps As System.Web.UI.WebControls.Literal
    Protected WithEvents txtComments As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtAuthor As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtKeywords As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtSubject As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtTitle As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnSetProps As System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnUploadFile As System.Web.UI.HtmlControls.HtmlInputButton

#Region "My Global Defs"
    ''' <summary>
    ''' Relative web path of the image that ReadProperties opens while IMGWITHPROPSPATH still holds
    ''' its default; the upload handler points it at the saved upload.
    ''' </summary>
    Protected IMGPATH As String = "images/land.jpg"
    ''' <summary>
    ''' Its default value marks that no edited copy exists yet; once the set handler changes it,
    ''' ReadProperties reads from this path instead of IMGPATH.
    ''' </summary>
    Protected IMGWITHPROPSPATH As String = "images/spacer.gif"
    Protected Rand As Random = New Random()
#End Region

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The boxes are filled from the file only on the first request; on postback they keep the
        ' values the user posted, which the set handler then writes.
        If Not Page.IsPostBack Then
            ReadProperties()
        End If
    End Sub

    Private Sub btnUploadFile_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUploadFile.ServerClick
        Dim savePath As String = Server.MapPath("") & "\UploadedFiles\"

        Dim uploader As ElementIT.PowUpload.Upload = New ElementIT.PowUpload.Upload()
        Dim file1 As ElementIT.PowUpload.UploadedFile

        ' When no file was posted, the handler does nothing.
        If uploader.Files.Count > 0 Then
            'saves the file sent from the client
            file1 = uploader.Files("file1")
            ' Only the five listed image extensions, compared in lower case, are accepted; any
            ' other upload returns without being saved.
            If Array.IndexOf(New String() {".jpg", ".jpeg", ".gif", ".png", ".bmp"}, System.IO.Path.GetExtension(file1.SafeFileName).ToLower()) < 0 Then Exit Sub

            file1.SaveAs(savePath & file1.SafeFileName, True)
            ' Pointing IMGPATH at the saved file makes the following ReadProperties show this
            ' upload's properties.
            IMGPATH = "UploadedFiles/" & file1.SafeFileName
            ReadProperties()
        End If
    End Sub

    Private Sub ReadProperties()
        Dim fileName As String
        ' Example: with both defaults, fileName becomes the page folder plus "\images\land.jpg",
        ' with slashes turned into backslashes to form a disk path.
        If IMGWITHPROPSPATH.ToLower() = "images/spacer.gif" Then
            fileName = Server.MapPath("") & "\" & IMGPATH.Replace("/", "\")
        Else
            fileName = Server.MapPath("") & "\" & IMGWITHPROPSPATH.Replace("/", "\")
        End If
        ' All outputs are cleared first so that properties missing from this image don't keep
        ' values from the posted form.
        customProps.Text = ""

        txtTitle.Value = ""
        txtComments.Value = ""
        txtAuthor.Value = ""
        txtKeywords.Value = ""
        txtSubject.Value = ""

        Dim img As Image = Image.FromFile(System.IO.Path.GetFullPath(fileName))

        'GET: Properties
        Dim myPropItems As Imaging.PropertyItem()
        Dim myPropItem As Imaging.PropertyItem
        myPropItems = img.PropertyItems

        For Each myPropItem In myPropItems
            ' Ids 40091 to 40095 are the ones the set handler writes; their bytes are read back as
            ' UTF-16 into the matching box.
            Select Case myPropItem.Id
                Case 40091
                    txtTitle.Value = Encoding.Unicode.GetString(myPropItem.Value)
                Case 40092
                    txtComments.Value = Encoding.Unicode.GetString(myPropItem.Value)
                Case 40093
                    txtAuthor.Value = Encoding.Unicode.GetString(myPropItem.Value)
                Case 40094
                    txtKeywords.Value = Encoding.Unicode.GetString(myPropItem.Value)
                Case 40095
                    txtSubject.Value = Encoding.Unicode.GetString(myPropItem.Value)
                Case Else
                    ' Every other item is shown twice, decoded once as UTF-16 and once as ASCII,
                    ' and each decoding is HTML-encoded before it is appended to the literal.
                    customProps.Text += "id:&nbsp;" & myPropItem.Id.ToString() & "&nbsp;Type:&nbsp;" & myPropItem.Type.ToString() & "&nbsp;Value:&nbsp;" & Server.HtmlEncode(System.Text.Encoding.Unicode.GetString(myPropItem.Value))
                    customProps.Text += myPropItem.Id.ToString & "    " & Server.HtmlEncode(System.Text.Encoding.ASCII.GetString(myPropItem.Value))
            End Select
        Next myPropItem
        ' Disposing releases the file that Image.FromFile keeps open.
        img.Dispose()
    End Sub

    Private Sub btnSetProps_ServerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetProps.ServerClick
        ' Nothing happens unless the form posted a non-empty IMGPATH value, which is taken as
        ' relative to the page folder.
        If (Request.Form("IMGPATH") <> "") Then
            IMGPATH = Request.Form("IMGPATH")
            Dim savePath As String = Server.MapPath("") & "\UploadedFiles\"
            Dim fileName As String = System.IO.Path.GetFullPath(Server.MapPath("") & "\" & IMGPATH.Replace("/", "\"))

            ' The resolved path must fall under the page folder; otherwise the handler returns
            ' without touching any file.
            If Not IsInsideFolder(fileName, Server.MapPath("")) Then
                Exit Sub
            End If

            Dim img As Image = Image.FromFile(fileName)

            ' GET : Properties
            Dim myPropItems As Imaging.PropertyItem()
            Dim myPropItem As Imaging.PropertyItem
            myPropItems = img.PropertyItems
            ' An existing item from the image is reused as a template because PropertyItem has no
            ' public constructor; for an image with no items, one is created through its
            ' non-public constructor.
            If myPropItems.Length > 0 Then
                myPropItem = myPropItems(0)
            Else
                myPropItem = Activator.CreateInstance(GetType(Imaging.PropertyItem), True)
            End If

            ' The same item object is rewritten and set five times, once per id, with Len kept
            ' equal to the byte count of the UTF-16 text.
            Dim values As Byte() = Encoding.Unicode.GetBytes(txtTitle.Value)
            myPropItem.Id = 40091
            myPropItem.Len = values.Length
            myPropItem.Value = values
            myPropItem.Type = 1
            img.SetPropertyItem(myPropItem)

            values = Encoding.Unicode.GetBytes(txtComments.Value)
            myPropItem.Id = 40092
            myPropItem.Len = values.Length
            myPropItem.Value = values
            myPropItem.Type = 1
            img.SetPropertyItem(myPropItem)

            values = Encoding.Unicode.GetBytes(txtAuthor.Value)
            myPropItem.Id = 40093
            myPropItem.Len = values.Length
            myPropItem.Value = values
            myPropItem.Type = 1
            img.SetPropertyItem(myPropItem)

            values = Encoding.Unicode.GetBytes(txtKeywords.Value)
            myPropItem.Id = 40094
            myPropItem.Len = values.Length
            myPropItem.Value = values
            myPropItem.Type = 1
            img.SetPropertyItem(myPropItem)

            values = Encoding.Unicode.GetBytes(txtSubject.Value)
            myPropItem.Id = 40095
            myPropItem.Len = values.Length
            myPropItem.Value = values
            myPropItem.Type = 1
            img.SetPropertyItem(myPropItem)

            ' Example: IMGPATH "images/land.jpg" saves to UploadedFiles\withprops_land.jpg in Jpeg
            ' format, so the source file itself is not overwritten.
            img.Save(System.IO.Path.GetFullPath(savePath & "withprops_" & System.IO.Path.GetFileName(IMGPATH)), GetImageFormat(IMGPATH))
            img.Dispose()

            ' This is recorded only after the save succeeds, so that later reads use the edited
            ' copy.
            IMGWITHPROPSPATH = "UploadedFiles/" & "withprops_" & System.IO.Path.GetFileName(IMGPATH)
        End If

    End Sub

    Private Function IsInsideFolder(ByVal path As String, ByVal folder As String) As Boolean
        Dim root As String = System.IO.Path.GetFullPath(folder)
        ' The trailing separator stops a sibling such as "C:\site2\x" from matching the root
        ' "C:\site".
        If Not root.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            root = root & System.IO.Path.DirectorySeparatorChar
        End If
        ' Both sides are lowered, so the comparison ignores case.
        Return System.IO.Path.GetFullPath(path).ToLower().StartsWith(root.ToLower())
    End Function

    Private Function GetImageFormat(ByRef filename As String) As System.Drawing.Imaging.ImageFormat
        Dim strExtension As String
        strExtension = System.IO.Path.GetExtension(filename).ToLower
        ' An unknown or missing extension falls back to Jpeg, and ".jpeg" maps to Jpeg just like
        ' ".jpg".
        Select Case strExtension
            Case ".jpg"
                GetImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg
            Case ".bmp"
                GetImageFormat = System.Drawing.Imaging.ImageFormat.Bmp
            Case ".gif"
                GetImageFormat = System.Drawing.Imaging.ImageFormat.Gif
            Case ".png"
                GetImageFormat = System.Drawing.Imaging.ImageFormat.Png
            Case ".jpeg"
                GetImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg
            Case Else
                GetImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg
        End Select
    End Function

End Class
End Namespace
