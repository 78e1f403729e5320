Imports System.IO
Imports System.Web

Public Class Download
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
        Dim filePath As String = Request.QueryString("filepath")

        ' Check if the file exists in the upload folder
        If Not IsInUploadFolder(filePath) OrElse Not File.Exists(filePath) Then
            Response.Write("File " & Server.HtmlEncode(filePath) & " not exists!")
            Return
        End If

        ' This file stream and reader will be used to read the file to the response stream in chunks
        Dim fileReader As BinaryReader = Nothing

        Dim fileName As String = HttpUtility.UrlEncode(Path.GetFileName(filePath))
        Dim size As Long = 1024000
        Dim fileSize As Long

        Dim inputStream As FileStream = Nothing

        Try
            inputStream = New FileStream(filePath, FileMode.Open, FileAccess.Read)
            fileReader = New BinaryReader(inputStream)
            fileSize = inputStream.Length

            Response.ClearContent()
            Response.Buffer = True
            Response.ContentType = "application/octet-stream"
            Response.AddHeader("Content-Length", fileSize.ToString())

            If Request.QueryString("todo") = "view" Then
                Response.AddHeader("Content-Disposition", "inline; filename=""" & fileName & """")
            Else
                Response.AddHeader("Content-Disposition", "attachment; filename=""" & fileName & """")
            End If

            Dim position As Long = 0


            While position < fileSize
                If fileSize < position + size Then
                    size = fileSize - position
                End If

                Response.BinaryWrite(fileReader.ReadBytes(CInt(size)))
                Response.Flush()
                position += size
            End While
        Catch ex As Exception
            ' File open/read error: end the request with the error, not with a short download
            Throw
        Finally
            If Not fileReader Is Nothing Then
                fileReader.Close()
            End If
            If Not inputStream Is Nothing Then
                inputStream.Close()
            End If
        End Try

    End Sub

    Private Function IsInUploadFolder(ByVal filePath As String) As Boolean
        If filePath Is Nothing OrElse filePath.Length = 0 Then
            Return False
        End If

        Dim fullPath As String
        Dim baseDirectory As String
        Try
            baseDirectory = Path.GetFullPath(Server.MapPath("") & "\UploadedFiles\")
            fullPath = Path.GetFullPath(filePath)
        Catch ex As Exception
            Return False
        End Try

        Return fullPath.StartsWith(baseDirectory, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
