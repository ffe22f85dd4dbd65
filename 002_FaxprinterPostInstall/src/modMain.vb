' Cleans up after an install in three steps that run in order: it deletes matching printers
' through WMI, replaces gui.exe with new-gui.exe in the application folder, and removes uninstall
' registry entries whose URLInfoAbout value matches a fixed string. When the copy or the registry
' deletion is denied, ElevateUnlessElevated relaunches this same executable with "-E" through the
' runas verb. The relaunched copy sees an argument, so it does not relaunch again.
Imports Microsoft.Win32
Imports System.Management
Imports System.Security

Public Class modMain

    <STAThread()> _
    Public Shared Sub Main(ByVal sArgs() As String)

        Dim prnName As String
        Dim prn As ManagementObject

        Try
            ' Lists every printer in the local default WMI namespace.
            Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher(New ManagementScope(ManagementPath.DefaultPath), New SelectQuery("select * from Win32_Printer"))
            Dim prnCollection As ManagementObjectCollection = searcher.Get()
            For Each prn In prnCollection
                prnName = prn.GetPropertyValue("Name")
                ' The name must match one of the two spellings exactly, including case. Any
                ' failure stops the printer loop and only shows its message.
                If (prnName.Equals("Alvilio Fax-Drucker")) Or (prnName.Equals("Alvilio Faxdrucker")) Then prn.Delete()
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Dim sSrcFileName As String = String.Format("{0}\\{1}", My.Application.Info.DirectoryPath, "new-gui.exe")
        Dim sDestFileName As String = String.Format("{0}\\{1}", My.Application.Info.DirectoryPath, "gui.exe")
        ' The copy runs only when both files exist, so gui.exe is overwritten but never created.
        ' Exceptions other than the two caught below are not handled here and end the program.
        If ((IO.File.Exists(sSrcFileName)) And (IO.File.Exists(sDestFileName))) Then
            Try
                IO.File.Copy(sSrcFileName, sDestFileName, True)
            Catch ex As SecurityException
                ElevateUnlessElevated(sArgs)
            Catch ex As UnauthorizedAccessException
                ElevateUnlessElevated(sArgs)
            End Try
        End If

        Dim rkRegistryKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall")
        Dim rkSubRegistryKey As Microsoft.Win32.RegistryKey
        ' Names are collected first and deleted later, because this key was opened read-only.
        Dim delList As New ArrayList

        Dim subKey As String
        For Each subKey In rkRegistryKey.GetSubKeyNames
            rkSubRegistryKey = rkRegistryKey.OpenSubKey(subKey)
            Dim valueName As String

            For Each valueName In rkSubRegistryKey.GetValueNames
                If valueName.Equals("URLInfoAbout") Then
                    ' GetValue returns Object, so a value that is not a string never matches.
                    If rkSubRegistryKey.GetValue("URLInfoAbout").Equals("http://www.printvendor.example") Then
                        delList.Add(subKey)
                    End If
                End If
            Next
            rkSubRegistryKey.Close()
        Next
        rkRegistryKey.Close()

        If delList.Count > 0 Then
            Try
                ' Reopened with write access, which DeleteSubKey needs.
                rkRegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall", True)
                Dim subKeyToDelete As String
                For Each subKeyToDelete In delList
                    rkRegistryKey.DeleteSubKey(subKeyToDelete)
                Next
                rkRegistryKey.Close()
            Catch ex As SecurityException
                ElevateUnlessElevated(sArgs)
            End Try
        End If

    End Sub

    Public Shared Sub ElevateUnlessElevated(ByVal argv() As String)
        ' No arguments means this is the first, unelevated launch.
        If argv.Length = 0 Then
            Dim assemblyFilename As String
            assemblyFilename = String.Format("{0}\\{1}", My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName + ".exe")
            Dim processInfo As New ProcessStartInfo(assemblyFilename, "-E")
            processInfo.Verb = "runas"
            processInfo.UseShellExecute = True

            Try
                Process.Start(processInfo)
            Catch ex As Exception
                ' On Vista, if you cancel the elevation prompt an exception is thrown.
            End Try
        Else
            ' Any argument at all, not only "-E", is taken as proof of elevation.
            MsgBox("Doing no work, because an argument was specified, so we assume that we are elevated.")
            MsgBox(String.Join(" and then ", argv))
        End If
    End Sub

End Class
