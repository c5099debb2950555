''' <summary>
''' Starts the survey-server stand-in (stubs/SURVEYSERVER) on a free loopback port with the sample
''' data, for the length of a test. LINK is a server link as SERVERS.json gives it.
''' </summary>
Public Class SURVEYSERVER
    Implements IDisposable
    Public LINK As String
    Public Shared ReadOnly DATA As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/SURVEYSERVER/data"))
    Private P As Process

    Public Sub New(Optional V As Integer = 3, Optional DATADIR As String = Nothing)
        Dim L As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        L.Start()
        Dim PORT = CType(L.LocalEndpoint, Net.IPEndPoint).Port
        L.Stop()
        Dim EXE = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SURVEYSERVER.exe")
        P = Process.Start(New ProcessStartInfo("mono", $"""{EXE}"" {PORT} ""{If(DATADIR, DATA)}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        P.BeginOutputReadLine()
        ' The server jobs show the hourglass picture, read beside the running exe: here the test host.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "zandloper.png"), Path.Combine(Application.StartupPath, "zandloper.png"), True)
        LINK = $"http://127.0.0.1:{PORT}/v{V}/index.php/admin/remotecontrol"
        For I = 1 To 100
            Try
                Using C As New Net.Sockets.TcpClient("127.0.0.1", PORT)
                    Exit For
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not P.HasExited Then P.Kill()
        P.WaitForExit()
    End Sub
End Class
