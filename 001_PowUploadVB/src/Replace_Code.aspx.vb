' Before compiling, add the reference to ..\Bin\Element-IT.PowUpload.dll
Imports ElementIT.PowUpload
Public Class ReplaceCode
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'Placeholder declaration required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Reset the result output
        Result.Text = ""

        ' Create PowUpload instance
        Dim myUpload As New Upload()
        ' Get the files collection
        Dim files As UploadedFileCollection = myUpload.Files

        ' Get the destination directory for the uploaded file
        Dim uploadDirectory As String
        uploadDirectory = Server.MapPath("") & "\UploadedFiles\"

        ' Get the uploaded file
        Dim upFile As UploadedFile = files("file1")

        ' Output the data about the file
        Result.Text &= "File <b>" & Server.HtmlEncode(upFile.FileName) & "</b> was uploaded successfully<br>"
        Result.Text &= "File size: <b>" & upFile.ContentLength & " bytes</b><br>"
        Result.Text &= "File content type: <b>" & Server.HtmlEncode(upFile.ContentType) & "</b><br>"

        ' Save the file with its original name
        If upFile.FileName <> "" Then
            upFile.SaveAs(uploadDirectory & UploadedFile.GetSafeName(upFile.FileName))
            Result.Text &= "File was saved to the folder <b>" & uploadDirectory & "</b><br>"
        End If

    End Sub

End Class
