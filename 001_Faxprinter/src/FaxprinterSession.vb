Imports System.Security.Cryptography

Public Class FaxprinterSession

    Private proxy As FaxprinterProxy
    Public sessionID As String = Nothing

    ''' <summary>
    ''' Tries a login on a fresh proxy: on success it stores the returned session ID in sessionId
    ''' and returns True; a server exception shows a message box and returns False with reason
    ''' untouched.
    ''' </summary>
    Public Shared Function canAuthenticateWithHash(ByVal username As String, ByVal passwordHash As String, Optional ByRef reason As String = Nothing, Optional ByRef sessionId As String = Nothing) As Boolean
        Dim proxy As FaxprinterProxy = New FaxprinterProxy()

        Try
            sessionId = proxy.Authenticate(username, passwordHash)
            Return True
        Catch ServerException As CookComputing.XmlRpc.XmlRpcServerException
            MsgBox(String.Format(My.Resources.Localizable.RemoteError, ServerException.Message), MsgBoxStyle.Critical, My.Resources.Localizable.ApplicationTitle)
        Catch FaultException As CookComputing.XmlRpc.XmlRpcFaultException
            ' Faults 20 and 21 become localized reasons and fall through to False; any other fault
            ' code propagates to the caller.
            Select Case FaultException.FaultCode
                Case 20
                    reason = My.Resources.Localizable.AuthenticationFailed
                    Exit Select
                Case 21
                    reason = My.Resources.Localizable.ServiceNotActive
                    Exit Select
                Case Else
                    Throw FaultException
            End Select
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Builds a session around an ID obtained earlier, without contacting the server.
    ''' </summary>
    Public Shared Function ResumeSession(ByVal sessionId As String) As FaxprinterSession
        Dim session As FaxprinterSession = New FaxprinterSession()
        session.sessionID = sessionId
        Return session
    End Function

    Sub New()
        proxy = New FaxprinterProxy()
    End Sub

    ''' <summary>
    ''' Every transfer and send call forwards sessionID, so it must be set here or through
    ''' ResumeSession first, or Nothing is sent.
    ''' </summary>
    Public Sub authenticate(ByVal username As String, ByVal passwordHash As String)
        sessionID = proxy.Authenticate(username, passwordHash)
    End Sub

    Public Sub startTransfer()
        proxy.BeginTransfer(sessionID, "ps.gz")
    End Sub

    Public Sub endTransfer()
        proxy.FinishTransfer(sessionID)
    End Sub

    Public Sub send(ByVal number As String)
        proxy.sendFaxFromEncodedUpload(sessionID, number)
    End Sub

    Public Sub transferBase64(ByRef base64 As String)
        proxy.TransferEncodedData(sessionID, base64)
    End Sub

    Public Sub transfer(ByVal data As String)
        ' Text is encoded as UTF-8 and then Base64, e.g. "AB" becomes bytes 41 42 and the string
        ' "QUI=".
        Dim base64 As String = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(data))
        proxy.TransferEncodedData(sessionID, base64)
        base64 = Nothing
        data = Nothing
    End Sub

    Public Shared Function MD5HexDigest(ByVal from As String) As String
        Dim md5Provider As New MD5CryptoServiceProvider()

        ' Default is the system ANSI code page, so digests of non-ASCII input vary between
        ' machines.
        Dim hash As Byte() = md5Provider.ComputeHash(Text.Encoding.Default.GetBytes(from))
        Dim hashAsHex As New Text.StringBuilder(32)

        Dim i As Integer
        For i = 0 To hash.Length - 1
            ' Convert.ToString gives a single digit for values below 16, e.g. 0x0A yields "a"; the
            ' padding keeps the result at 32 lowercase hex characters.
            If hash(i) < 16 Then
                hashAsHex.Append("0")
            End If
            hashAsHex.Append(Convert.ToString(hash(i), 16))
        Next

        Return hashAsHex.ToString()
    End Function

End Class
