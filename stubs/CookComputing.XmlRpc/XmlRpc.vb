' Stand-in for the XML-RPC client library CookComputing.XmlRpc, which no package source serves here.
' It holds only what FaxprinterProxy and FaxprinterSession use: string arguments, and string or
' integer values back.
Imports System.Net
Imports System.Reflection

<AttributeUsage(AttributeTargets.Class)> _
Public Class XmlRpcUrlAttribute
    Inherits Attribute

    Public ReadOnly Uri As String

    Sub New(ByVal uri As String)
        Me.Uri = uri
    End Sub
End Class

<AttributeUsage(AttributeTargets.Method)> _
Public Class XmlRpcMethodAttribute
    Inherits Attribute

    Public ReadOnly Method As String

    Sub New(ByVal method As String)
        Me.Method = method
    End Sub
End Class

' A <fault> response of the server.
Public Class XmlRpcFaultException
    Inherits ApplicationException

    Public ReadOnly FaultCode As Integer
    Public ReadOnly FaultString As String

    Sub New(ByVal faultCode As Integer, ByVal faultString As String)
        MyBase.New(faultString)
        Me.FaultCode = faultCode
        Me.FaultString = faultString
    End Sub
End Class

' An HTTP error status of the server.
Public Class XmlRpcServerException
    Inherits ApplicationException

    Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class

Public Class XmlRpcClientProtocol

    Public Url As String
    Public UserAgent As String

    Sub New()
        Dim urlAttribute As XmlRpcUrlAttribute = Attribute.GetCustomAttribute(Me.GetType(), GetType(XmlRpcUrlAttribute))
        If urlAttribute IsNot Nothing Then Url = urlAttribute.Uri
    End Sub

    Public Function Invoke(ByVal method As MethodBase, ByVal args As Object()) As Object
        Dim methodName As String = CType(Attribute.GetCustomAttribute(method, GetType(XmlRpcMethodAttribute)), XmlRpcMethodAttribute).Method
        Dim methodCall = <?xml version="1.0"?>
                         <methodCall>
                             <methodName><%= methodName %></methodName>
                             <params><%= From arg In args Select <param><value><string><%= arg %></string></value></param> %></params>
                         </methodCall>

        Dim request As HttpWebRequest = WebRequest.Create(Url)
        request.Method = "POST"
        request.ContentType = "text/xml"
        request.UserAgent = UserAgent
        Dim response As XDocument = Nothing
        Try
            Using writer As New IO.StreamWriter(request.GetRequestStream())
                methodCall.Save(writer)
            End Using
            Using webResponse As WebResponse = request.GetResponse()
                response = XDocument.Load(webResponse.GetResponseStream())
            End Using
        Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
            Throw New XmlRpcServerException(CType(ex.Response, HttpWebResponse).StatusDescription)
        Catch ex As WebException When TypeOf ex.InnerException Is Threading.ThreadAbortException
            ' Mono wraps an abort of the calling thread in a WebException; the abort goes on as itself.
            Threading.Thread.CurrentThread.Abort()
        End Try

        Dim fault As XElement = response...<fault>.FirstOrDefault()
        If fault IsNot Nothing Then
            Dim members = fault...<member>.ToDictionary(Function(m) m.<name>.Value, Function(m) ValueOf(m.<value>.First()))
            Throw New XmlRpcFaultException(members("faultCode"), members("faultString"))
        End If
        Return ValueOf(response...<param>.<value>.First())
    End Function

    ' An XML-RPC value: <int> and <i4> as Integer, any other type, or none, as its text.
    Private Shared Function ValueOf(ByVal value As XElement) As Object
        Dim typed As XElement = value.Elements().FirstOrDefault()
        If typed Is Nothing Then Return value.Value
        If typed.Name.LocalName = "int" Or typed.Name.LocalName = "i4" Then Return CInt(typed.Value)
        Return typed.Value
    End Function

End Class
