' Before compiling, add the reference to ..\Bin\Element-IT.PowUpload.dll
Imports ElementIT.PowUpload

Public Class Simpleupload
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

        ' Get the destination directory for uploaded files
        Dim destinationDirectory As String
        destinationDirectory = Server.MapPath("") & "\UploadedFiles\"

        ' Loop thru uploaded files
        Dim i As Integer
        For i = 0 To myUpload.Files.Count - 1
            ' Get the file
            Dim upFile As UploadedFile = myUpload.Files(i)
            If upFile.SafeFileName = "" Then
                Continue For
            End If

            Result.Text &= "File <b>" & Server.HtmlEncode(upFile.SafeFileName) & "</b> was uploaded successfully<br>"
            Result.Text &= "File size: <b>" & upFile.ContentLength & " bytes</b><br>"
            Result.Text &= "File content type: <b>" & Server.HtmlEncode(upFile.ContentType) & "</b><br>"
            Result.Text &= "File path on the client computer: <b>" & Server.HtmlEncode(upFile.ClientFilePath) & "</b><br>"
            Result.Text &= "File field name in the form: <b>" & Server.HtmlEncode(upFile.FieldName) & "</b><br>"
            Result.Text &= "File temp path: <b>" & upFile.TempFileName & "</b><br>"

            ' Save the file in its original name
            upFile.SaveAs(destinationDirectory & upFile.SafeFileName, True)
            Result.Text &= "File was saved to folder <b>" & destinationDirectory & "</b><br><hr>"
        Next

        Result.Text &= "Comment: <b>" & Server.HtmlEncode(Request.Form("comment")) & "</b><br>"

    End Sub

End Class
