''' <summary>
''' The site, started with the README's start command on a free loopback port, and stopped on Dispose.
''' With edits (pairs of text to find and its replacement), it serves a copy of src/ whose
''' web.config has them.
''' </summary>
Public Class Site
    Implements IDisposable

    Private ReadOnly _server As Process
    Private ReadOnly _port As Integer
    Private ReadOnly _copy As String

    Public Sub New(ParamArray edits As String())
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim info As New ProcessStartInfo("bash") With {.WorkingDirectory = root, .UseShellExecute = False}
        If edits.Length > 0 Then
            _copy = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Process.Start("cp", $"-r {root}/src {_copy}").WaitForExit()
            Dim config = File.ReadAllText(Path.Combine(_copy, "web.config"))
            For i = 0 To edits.Length - 1 Step 2
                config = config.Replace(edits(i), edits(i + 1))
            Next
            File.WriteAllText(Path.Combine(_copy, "web.config"), config)
            info.EnvironmentVariables("SITE") = _copy
        End If
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        _port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        info.Arguments = $"start.sh {_port}"
        _server = Process.Start(info)
        For attempt = 1 To 120
            Try
                If Fetch("ServerCheck.aspx").Status = HttpStatusCode.OK Then Return
            Catch e As WebException
            End Try
            Threading.Thread.Sleep(500)
        Next
        Dispose()
        Throw New TimeoutException("The site did not start.")
    End Sub

    ''' <summary>GET of a page of the site: its status code and body.</summary>
    Public Function Fetch(page As String) As (Status As HttpStatusCode, Body As String)
        Dim response As HttpWebResponse
        Try
            response = WebRequest.Create($"http://127.0.0.1:{_port}/{page}").GetResponse()
        Catch e As WebException When e.Response IsNot Nothing
            response = e.Response
        End Try
        Using reader As New StreamReader(response.GetResponseStream())
            Return (response.StatusCode, reader.ReadToEnd())
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", _server.Id.ToString()).WaitForExit()
        _server.WaitForExit()
        If _copy IsNot Nothing Then Directory.Delete(_copy, True)
    End Sub
End Class
