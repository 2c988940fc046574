''' <summary>
''' The site, started with the README's start command on a free loopback port, and stopped on Dispose.
''' </summary>
Public Class Site
    Implements IDisposable

    Private ReadOnly _server As Process
    Private ReadOnly _port As Integer

    Public Sub New()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        _port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        _server = Process.Start(New ProcessStartInfo("bash", $"start.sh {_port}") With {.WorkingDirectory = root, .UseShellExecute = False})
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
    End Sub
End Class
