' Stand-in for the remote fax service and the crash reporter, which can't be had here. It serves
' HTTP on 127.0.0.1 and is reached through http_proxy, so the requests keep their own URLs.
'   FaxService.exe <port> <folder> <endpoint path> <user>:<password>[:inactive] ...
' XML-RPC calls to <endpoint path> do the fax service's work: each fax sent lands in <folder>/outbox
' as "<recipient>.<n>.ps". POSTs to /reports.xml land in <folder>/reports. Other paths answer 404.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module FaxService

    Private folder As String
    Private endpoint As String
    Private ReadOnly accounts As New Dictionary(Of String, String())
    ' Upload of each session; Nothing until its transfer begins.
    Private ReadOnly uploads As New Dictionary(Of String, MemoryStream)

    Public Sub Main(ByVal args As String())
        folder = args(1)
        endpoint = args(2)
        For Each account As String In args.Skip(3)
            accounts(account.Split(":"c)(0)) = account.Split(":"c)
        Next
        Directory.CreateDirectory(Path.Combine(folder, "outbox"))
        Directory.CreateDirectory(Path.Combine(folder, "reports"))

        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Converse(client)).Start()
        Loop
    End Sub

    ' Answers the requests of one connection, kept alive until the client closes it.
    Private Sub Converse(ByVal connection As TcpClient)
        Using client As TcpClient = connection, stream As NetworkStream = client.GetStream()
            Try
                Do While Serve(stream)
                Loop
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

    ' Answers one request; False when the client has closed the connection.
    Private Function Serve(ByVal stream As NetworkStream) As Boolean
        Dim header As New StringBuilder()
        Do Until header.ToString().EndsWith(vbCrLf & vbCrLf)
            Dim b As Integer = stream.ReadByte()
            If b < 0 Then Return False
            header.Append(ChrW(b))
        Loop
        Dim lines As String() = header.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim target As String = lines(0).Split(" "c)(1)
        Dim fields = lines.Skip(1).ToDictionary(Function(l) l.Split(":"c)(0).ToLowerInvariant(), Function(l) l.Substring(l.IndexOf(":"c) + 1).Trim())

        ' The body is read only by its Content-Length, and a request without one counts as empty;
        ' a chunked body, which HTTP/1.1 lets a client send, is not decoded, so its bytes would be
        ' read as the next request's header.
        Dim body(If(fields.ContainsKey("content-length"), CInt(fields("content-length")), 0) - 1) As Byte
        Dim read As Integer = 0
        Do While read < body.Length
            Dim n As Integer = stream.Read(body, read, body.Length - read)
            If n = 0 Then Throw New EndOfStreamException("request body cut short")
            read += n
        Loop

        Dim requestPath As String = If(target.StartsWith("/"), target, New Uri(target).AbsolutePath)
        SyncLock uploads
            If requestPath = "/reports.xml" Then
                File.WriteAllBytes(NextFile("reports", "report", ".xml"), body)
                Reply(stream, "201 Created", "")
            ElseIf requestPath = endpoint Then
                Dim response As XDocument
                Try
                    response = Dispatch(XDocument.Parse(Encoding.UTF8.GetString(body)))
                Catch ex As Exception
                    response = Fault(23, ex.Message)
                End Try
                Reply(stream, "200 OK", response.Declaration.ToString() & response.ToString())
            Else
                Reply(stream, "404 Not Found", "")
            End If
        End SyncLock
        Return True
    End Function

    Private Sub Reply(ByVal stream As NetworkStream, ByVal status As String, ByVal body As String)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/xml" & vbCrLf &
            "Content-Length: " & Encoding.UTF8.GetByteCount(body) & vbCrLf & vbCrLf & body)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    Private Function Dispatch(ByVal request As XDocument) As XDocument
        Dim method As String = request...<methodName>.Value
        Dim params As String() = request...<param>.Select(Function(p) p.<value>.Value).ToArray()

        If method = "faxprinter.authenticate" Then
            ' params: vendor, os, version, os_version, username, MD5 hex digest of the password
            Dim account As String() = Nothing
            If Not accounts.TryGetValue(params(4), account) OrElse Md5Hex(account(1)) <> params(5) Then Return Fault(20, "authentication failed")
            If account.Length > 2 AndAlso account(2) = "inactive" Then Return Fault(21, "account not active")
            Dim sessionId As String = Guid.NewGuid().ToString("N")
            uploads(sessionId) = Nothing
            Return Result(sessionId)
        End If

        If params.Length = 0 OrElse Not uploads.ContainsKey(params(0)) Then Return Fault(22, "unknown session")
        Select Case method
            Case "faxprinter.begin_transfer"
                uploads(params(0)) = New MemoryStream()
            Case "faxprinter.transfer_encoded_data_v2"
                Dim data As Byte() = Convert.FromBase64String(params(1))
                uploads(params(0)).Write(data, 0, data.Length)
            Case "faxprinter.finishTransfer"
            Case "faxprinter.send_fax_from_encoded_upload"
                Dim fax As New MemoryStream()
                Using gzip As New GZipStream(New MemoryStream(uploads(params(0)).ToArray()), CompressionMode.Decompress)
                    gzip.CopyTo(fax)
                End Using
                File.WriteAllBytes(NextFile("outbox", params(1), ".ps"), fax.ToArray())
            Case Else
                Return Fault(1, "unknown method " & method)
        End Select
        Return Result("")
    End Function

    Private Function NextFile(ByVal subfolder As String, ByVal name As String, ByVal extension As String) As String
        Dim dir As String = Path.Combine(folder, subfolder)
        Return Path.Combine(dir, name & "." & (Directory.GetFiles(dir).Length + 1) & extension)
    End Function

    Private Function Md5Hex(ByVal password As String) As String
        Using md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            Return String.Concat(md5.ComputeHash(Encoding.UTF8.GetBytes(password)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    Private Function Result(ByVal value As String) As XDocument
        Return <?xml version="1.0"?>
               <methodResponse><params><param><value><string><%= value %></string></value></param></params></methodResponse>
    End Function

    Private Function Fault(ByVal code As Integer, ByVal message As String) As XDocument
        Return <?xml version="1.0"?>
               <methodResponse><fault><value><struct>
                   <member><name>faultCode</name><value><int><%= code %></int></value></member>
                   <member><name>faultString</name><value><string><%= message %></string></value></member>
               </struct></value></fault></methodResponse>
    End Function

End Module
