''' <summary>
''' Reports an unhandled exception: with a debugger attached it rethrows it, otherwise it writes an
''' indented UTF-8 XML report in memory with the OS version, application name, vendor and version,
''' command-line arguments, exception class, message and stack trace, and the saved login, and posts
''' it over HTTP. Any failure while building or posting the report is swallowed, after which a
''' fatal-error message box is shown and the Windows Forms application is told to exit, so the user
''' sees the same ending whether or not the report arrived.
''' </summary>
Class UnhandledExceptionHandler

    Sub New()

    End Sub

    Sub Handle(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs)

        If System.Diagnostics.Debugger.IsAttached Then
            Throw e.Exception
        End If

        Try

#If TRUE Then

            ' False omits the byte order mark, so the string decoded from the stream does not
            ' begin with one.
            Dim UTF8 As New System.Text.UTF8Encoding(False)
            Dim xml_stream As New System.IO.MemoryStream()
            Dim settings As New System.Xml.XmlWriterSettings()

            settings.Indent = True
            settings.IndentChars = "  "
            settings.Encoding = UTF8
            settings.ConformanceLevel = Xml.ConformanceLevel.Document

            Dim writer As Xml.XmlWriter = System.Xml.XmlWriter.Create(xml_stream, settings)

            writer.WriteStartElement("report")

            writer.WriteStartElement("environment")
            writer.WriteElementString("os-version", Environment.OSVersion.ToString())
            writer.WriteEndElement()

            writer.WriteStartElement("application")
            writer.WriteElementString("name", "Faxdrucker")
            writer.WriteElementString("vendor", My.Application.Info.CompanyName.ToString())
            writer.WriteElementString("version", My.Application.Info.Version.ToString())

            writer.WriteStartElement("arguments")
            Dim i As Integer = 0
            For Each arg As String In System.Environment.GetCommandLineArgs()
                ' Numbering starts at 1, so the executable path, which GetCommandLineArgs returns
                ' first, becomes argument-1.
                i = i + 1
                writer.WriteElementString("argument-" & i, arg)
            Next
            writer.WriteEndElement()

            writer.WriteEndElement()

            writer.WriteStartElement("exception")
            writer.WriteElementString("class", e.Exception.GetType().ToString())
            writer.WriteElementString("message", e.Exception.Message)
            writer.WriteElementString("stracktrace", e.Exception.StackTrace)
            writer.WriteEndElement()

            writer.WriteStartElement("authentication")
            Dim login As String = My.Settings.Login
            writer.WriteElementString("username", login)
            writer.WriteEndElement()

            ' Closing flushes the writer into the stream; calling ToArray before this could miss
            ' buffered output.
            writer.Close()

            Dim utf8_bytes As Byte() = xml_stream.ToArray()
            Dim xml_string As String = UTF8.GetString(utf8_bytes)

            Dim webRequest As System.Net.HttpWebRequest = DirectCast(System.Net.WebRequest.Create("http://crashreporter.faxservice.example/reports.xml"), System.Net.HttpWebRequest)

            webRequest.Method = "post"
            webRequest.Accept = "application/xml"
            webRequest.ContentType = "text/xml"

            Dim requestWriter = New System.IO.StreamWriter(webRequest.GetRequestStream())
            requestWriter.Write(xml_string)
            requestWriter.Close()

            ' The request is completed here; an error status throws and is swallowed by the catch
            ' below.
            Dim webResponse As System.Net.HttpWebResponse = DirectCast(webRequest.GetResponse(), System.Net.HttpWebResponse)
            webResponse.Close()


#End If
        Catch ex As Exception

        End Try
        MsgBox(My.Resources.Localizable.FatalException, MsgBoxStyle.Critical, My.Resources.Localizable.ApplicationTitle)
        System.Windows.Forms.Application.Exit()
    End Sub

End Class
