Imports CookComputing.XmlRpc

''' <summary>
''' Remote calls go to this endpoint unless the constructor replaces Url.
''' </summary>
<XmlRpcUrl("http://remote.faxservice.example/dispatch.fcgi")> _
Public Class FaxprinterProxy
    Inherits XmlRpcClientProtocol

    Sub New()
        UserAgent = String.Format("{0} Faxprinter {1}; Windows (.NET)", My.Application.Info.CompanyName, My.Application.Info.Version.ToString())

        ' For one specific company name the proxy is pointed at a different XML-RPC endpoint
        ' instead of the attribute's.
        If My.Application.Info.CompanyName.Equals("Northwind") Then
            Url = "http://onlinefax.carrier.example/software/xml-rpc"
        End If
    End Sub

    Public Function Authenticate(ByVal username As String, ByVal password As String) As String
        ' The four empty strings are placeholders: AuthenticateX ignores its first four
        ' parameters, so these values never reach the server.
        Return AuthenticateX("", "", "", "", username, password)
    End Function

    <XmlRpcMethod("faxprinter.authenticate")> _
    Public Function AuthenticateX(ByVal vendor As String, ByVal os As String, ByVal version As String, ByVal os_version As String, ByVal username As String, ByVal password As String) As String
        ' Invoke takes the remote name from the current method's XmlRpcMethod attribute and sends
        ' the array in order, here with application and OS details read from the running process
        ' in place of the first four parameters.
        Return Invoke(System.Reflection.MethodBase.GetCurrentMethod(), _
                                New Object() {My.Application.Info.CompanyName, "Windows", My.Application.Info.Version.ToString(), System.Environment.OSVersion.ToString(), username, password})
    End Function

    <XmlRpcMethod("faxprinter.begin_transfer")> _
    Public Sub BeginTransfer(ByVal sessionID As String, ByVal enclosure As String)
        Invoke(System.Reflection.MethodBase.GetCurrentMethod(), _
                                New Object() {sessionID, enclosure})
    End Sub

    <XmlRpcMethod("faxprinter.transfer_encoded_data_v2")> _
    Public Sub TransferEncodedData(ByVal sessionID As String, ByRef data As String)
        Invoke(System.Reflection.MethodBase.GetCurrentMethod(), _
                                New Object() {sessionID, data})
    End Sub

    <XmlRpcMethod("faxprinter.finishTransfer")> _
    Public Sub FinishTransfer(ByVal sessionID As String)
        Invoke(System.Reflection.MethodBase.GetCurrentMethod(), _
                                New Object() {sessionID})
    End Sub

    <XmlRpcMethod("faxprinter.send_fax_from_encoded_upload")> _
    Public Sub sendFaxFromEncodedUpload(ByVal sessionID As String, ByVal recipients As String)
        Invoke(System.Reflection.MethodBase.GetCurrentMethod(), _
                                New Object() {sessionID, recipients})
    End Sub


End Class
