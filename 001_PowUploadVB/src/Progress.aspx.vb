Imports ElementIT.PowUpload

Public Class Progress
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

    Protected myProgress As ElementIT.PowUpload.Progress
    Protected PercentDone As Integer
    Protected ProgressWidth As String
    Protected metaRefresh As String
    Protected closeScript As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Expires = -1
        Response.CacheControl = "No-cache"

        ' *** Get progress ***
        myProgress = New ElementIT.PowUpload.Progress( _
            Request.QueryString("UploadID"))

        ' Percent done as int
        PercentDone = myProgress.PercentDone

        ' Percent done as string + "%". Reset to at least 1 because it can be < 0
        If (PercentDone > 0) Then
            ProgressWidth = PercentDone.ToString() + "%"
        Else
            ProgressWidth = "1"
        End If

        ' Write HTML code to continue to update the progress, if the upload
        ' is in progress or scheduled. Otherwise, auto-close the window
        If myProgress.UploadStatus = UploadState.Uploading Or myProgress.UploadStatus = UploadState.Scheduled Then
            metaRefresh = "<meta http-equiv=" & Chr(34) & "Refresh" & Chr(34) & " content=" & Chr(34) & "1;URL=Progress.aspx?UploadID=" & Server.UrlEncode(Request.QueryString("UploadID")) & Chr(34) & ">"
        Else
            closeScript = "<script language='javascript'>top.close();</script>"
        End If
    End Sub

End Class
