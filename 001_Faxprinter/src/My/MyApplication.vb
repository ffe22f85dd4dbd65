Namespace My

	Partial Friend Class MyApplication

        Public postscript As Faxprinter.PostScript
        Public watched_objects As Hashtable
        ''' <summary>
        ''' Paths collected here are deleted when the application shuts down.
        ''' </summary>
        Public managedFiles As New List(Of String)

        Private Sub MyApplication_Shutdown(sender As Object, e As System.EventArgs) Handles Me.Shutdown
            ' Files are kept while debugging; delete failures are ignored so one locked file does
            ' not stop the rest.
            If Not System.Diagnostics.Debugger.IsAttached Then
                For Each fileName As String In managedFiles
                    Try
                        System.IO.File.Delete(fileName)
                    Catch ex As Exception

                    End Try
                Next
            End If
        End Sub

        Public Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Dim h As New Faxprinter.UnhandledExceptionHandler()

            h.Handle(sender, e)

            ' Prevents the framework from ending the process itself; the handler shows its own
            ' message and calls Application.Exit.
            e.ExitApplication = False
        End Sub
    End Class

End Namespace
