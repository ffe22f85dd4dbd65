' The fax service stand-in, started twice for the tests: at its endpoint, with an active and an
' inactive account, and at another path, where every call to the fax service answers 404.
Public Class Services
    Implements IDisposable

    Public ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "faxtest-" & Guid.NewGuid().ToString("N"))).FullName
    Friend ReadOnly started As New List(Of Process)
    ''' <summary>
    ''' Field initializers run in declaration order, so Folder and started already exist when Start
    ''' runs here; moving these lines above them would break Start.
    ''' </summary>
    Public ReadOnly Port As Integer = Start("/dispatch.fcgi")
    Public ReadOnly BrokenPort As Integer = Start("/elsewhere")

    Friend Function Start(ByVal endpoint As String) As Integer
        ' Binding to port 0 lets the OS choose a free loopback port, which is read and then
        ' released for the service to take.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Dim service As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FaxService.exe")
        ' Only the main endpoint uses Folder itself; any other endpoint gets its own new
        ' subfolder.
        started.Add(Process.Start("mono", String.Join(" ", service, port, If(endpoint = "/dispatch.fcgi", Folder, NewFolder()), endpoint, "anna:geheim olaf:pw:inactive")))
        ' Tries to connect up to 100 times, 100 ms apart (about ten seconds), until the service
        ' accepts.
        For attempt As Integer = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                    Return port
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        ' Reached only if no connection succeeded; the port is returned anyway.
        Return port
    End Function

    Public Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Folder, Guid.NewGuid().ToString("N"))).FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each service As Process In started
            service.Kill()
        Next
    End Sub

End Class
