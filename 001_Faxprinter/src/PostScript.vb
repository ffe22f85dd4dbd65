Public Class PostScript

    Public path As String
    ' The number of DSC "%%Page:" comments in the file; 0 where the file is missing.
    Public pages As Integer

    Sub New(ByVal path As String)
        Me.path = path
        If Not IO.File.Exists(path) Then Exit Sub

        For Each line As String In IO.File.ReadLines(path)
            If line.StartsWith("%%Page:") Then pages += 1
        Next
    End Sub

End Class
