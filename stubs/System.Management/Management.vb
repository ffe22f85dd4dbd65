' Stand-in for WMI, part of Windows, which Mono's System.Management has only in name: its
' ManagementObjectSearcher.Get throws NotImplementedException. It holds the Win32_Printer instances
' as the lines of the text file that the environment variable WMI_PRINTERS names, one printer name a
' line; a missing file makes the query fail.

Public Class ManagementPath

    Public Shared ReadOnly Property DefaultPath() As ManagementPath
        Get
            Return New ManagementPath()
        End Get
    End Property

End Class

Public Class ManagementScope

    Sub New(ByVal path As ManagementPath)
    End Sub

End Class

Public Class SelectQuery

    Sub New(ByVal queryString As String)
    End Sub

End Class

Public Class ManagementObjectSearcher

    Sub New(ByVal scope As ManagementScope, ByVal query As SelectQuery)
    End Sub

    ' The printers of the list, as the query "select * from Win32_Printer" returns them.
    Public Function [Get]() As ManagementObjectCollection
        Dim printers As New ManagementObjectCollection()
        For Each name As String In IO.File.ReadAllLines(Environment.GetEnvironmentVariable("WMI_PRINTERS"))
            printers.Add(New ManagementObject(name))
        Next
        Return printers
    End Function

End Class

Public Class ManagementObjectCollection
    Inherits List(Of ManagementObject)
End Class

Public Class ManagementObject

    Private ReadOnly name As String

    Friend Sub New(ByVal name As String)
        Me.name = name
    End Sub

    ' Win32_Printer's only property here is its Name.
    Public Function GetPropertyValue(ByVal propertyName As String) As Object
        If propertyName <> "Name" Then Throw New ArgumentException("Win32_Printer has no property " & propertyName)
        Return name
    End Function

    ' Removes the printer from the list.
    Public Sub Delete()
        Dim list As String = Environment.GetEnvironmentVariable("WMI_PRINTERS")
        IO.File.WriteAllLines(list, IO.File.ReadAllLines(list).Where(Function(line) line <> name))
    End Sub

End Class
