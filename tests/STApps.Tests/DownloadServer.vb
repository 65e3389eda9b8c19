''' <summary>
''' Starts stubs/download-server on a free port for a test class, points the installer at it
''' through STAPPS_DOWNLOAD_SERVER, and ends it.
''' </summary>
Public Class DownloadServer
    Implements IDisposable

    Public ReadOnly Url As String
    Public ReadOnly Folder As String
    Private ReadOnly prcServer As Process

    Sub New()
        Dim strTop As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs from the test binary folder one parent at a time until it finds a folder that
        ' holds stubs.
        Do Until Directory.Exists(Path.Combine(strTop, "stubs"))
            strTop = Path.GetDirectoryName(strTop.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Folder = Path.Combine(strTop, "stubs", "download")
        ' Port 0 lets the system pick a free loopback port. The listener is stopped at once so the
        ' server process can bind that port.
        Dim lsnFree As New TcpListener(IPAddress.Loopback, 0)
        lsnFree.Start()
        Dim intPort As Integer = CType(lsnFree.LocalEndpoint, IPEndPoint).Port
        lsnFree.Stop()
        prcServer = Process.Start(New ProcessStartInfo(Path.Combine(strTop, "stubs", "download-server"), intPort.ToString()) With {.UseShellExecute = False})
        ' Polls up to 100 times, 100 ms apart (about 10 seconds), until a connection succeeds. If
        ' none ever does, the constructor still returns normally.
        For intTry As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", intPort)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Url = "http://127.0.0.1:" & intPort & "/"
        Environment.SetEnvironmentVariable("STAPPS_DOWNLOAD_SERVER", Url)
    End Sub

    Sub Dispose() Implements IDisposable.Dispose
        ' Clears the variable before killing the server, so later test classes do not point at a
        ' dead port.
        Environment.SetEnvironmentVariable("STAPPS_DOWNLOAD_SERVER", Nothing)
        prcServer.Kill()
    End Sub
End Class
