''' <summary>Starts a site with the README's command, with the trial started in a registry of its own.</summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Computed once per test process and shared by every Site: the nearest folder above the test
    ''' binaries that holds the serve file.
    ''' </summary>
    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly Folder, Url As String
    ''' <summary>
    ''' A fresh temporary path per Site, so each site's registry state is kept apart from the user's
    ''' and from other sites'.
    ''' </summary>
    Public ReadOnly Registry As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly serve As Process

    Public Sub New(ByVal siteFolder As String)
        Folder = Path.Combine(Root, siteFolder)
        ' The writer must exit before the server starts, since both use the same
        ' MONO_REGISTRY_PATH set in Start.
        Dim writer As Process = Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PowUploadLicense.exe") & " writeregistry")
        writer.WaitForExit()
        ' Binding to port 0 lets the OS pick a free port. The listener is stopped at once so the
        ' server can bind that port itself.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Url = "http://127.0.0.1:" & port & "/"
        serve = Start(Path.Combine(Root, "serve"), Folder & " " & port)
        ' Polls up to 121 times, a second apart. Get throws WebException while nothing listens or
        ' while the index answers with an error, and the first good answer ends the constructor.
        For i As Integer = 0 To 120
            Try
                [Get]("")
                Return
            Catch e As WebException
                Thread.Sleep(1000)
            End Try
        Next
        Throw New Exception("The site did not start: " & Folder)
    End Sub

    Private Function Start(ByVal file As String, ByVal args As String) As Process
        ' UseShellExecute must be False for the EnvironmentVariables entry to reach the child
        ' process.
        Dim info As New ProcessStartInfo(file, args) With {.UseShellExecute = False}
        info.EnvironmentVariables("MONO_REGISTRY_PATH") = Registry
        Return Process.Start(info)
    End Function

    Public Function [Get](ByVal page As String) As String
        ' A new WebClient is made per call. It throws WebException on any failing status, which
        ' the constructor's polling and the tests rely on.
        Return New WebClient().DownloadString(Url & page)
    End Function

    ''' <summary>Posts fields as a browser does: {name, value} or {name, file name, content}, one char a byte.</summary>
    Public Function Post(ByVal page As String, ByVal ParamArray fields As String()()) As String
        Dim body As New StringBuilder()
        For Each f As String() In fields
            ' Fields are written in the order given, each opened by the fixed BOUNDARY line, so no
            ' value may contain that line.
            body.Append("--BOUNDARY" & vbCrLf & "Content-Disposition: form-data; name=""" & f(0) & """")
            If f.Length = 3 Then body.Append("; filename=""" & f(1) & """" & vbCrLf & "Content-Type: application/octet-stream")
            ' The value is always the last element: the plain value for two elements, the file
            ' content for three.
            body.Append(vbCrLf & vbCrLf & f(f.Length - 1) & vbCrLf)
        Next
        body.Append("--BOUNDARY--" & vbCrLf)
        Dim client As New WebClient()
        client.Headers("Content-Type") = "multipart/form-data; boundary=BOUNDARY"
        Try
            ' The body becomes bytes one per char, while the reply is decoded as UTF-8.
            Return Encoding.UTF8.GetString(client.UploadData(Url & page, Encoding.GetEncoding(28591).GetBytes(body.ToString())))
        Catch e As WebException When e.Response IsNot Nothing
            Return New StreamReader(e.Response.GetResponseStream()).ReadToEnd()
        End Try
    End Function

    ''' <summary>Posts the page back as its button's __doPostBack does, with the page's own hidden state.</summary>
    Public Function PostBack(ByVal page As String, ByVal button As String, ByVal ParamArray fields As String()()) As String
        ' __EVENTTARGET names the button, as __doPostBack sets it. The page is then fetched so its
        ' current hidden state can be copied.
        Dim form As New List(Of String()) From {New String() {"__EVENTTARGET", button}}
        ' The pattern needs the attributes in the order name, id, value; a page writing them
        ' otherwise would be posted without that state.
        For Each m As Match In Regex.Matches([Get](page), "name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            form.Add(New String() {m.Groups(1).Value, m.Groups(2).Value})
        Next
        ' Caller fields come last, after the copied state.
        form.AddRange(fields)
        Return Post(page, form.ToArray())
    End Function

    ''' <summary>A form field: {name, value} or {name, file name, content}.</summary>
    Public Shared Function F(ByVal ParamArray field As String()) As String()
        Return field
    End Function

    Public Function Saved(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(Folder, "UploadedFiles", name))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends kill to the server's process id, then waits for both the kill command and the
        ' server to exit.
        Process.Start("kill", serve.Id.ToString()).WaitForExit()
        serve.WaitForExit()
    End Sub

    Private Shared Function FindRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up one folder at a time. TrimEnd drops the trailing slash so that GetDirectoryName
        ' yields the parent and not the same folder.
        While Not File.Exists(Path.Combine(dir, "serve"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return dir
    End Function
End Class
