Imports System.Text.RegularExpressions

Module dispatcher

    Public Sub GetDispatcherInformation(ByRef postscriptPath As String, ByRef title As String)
        ' Later arguments override earlier ones, values end at a comma, and absent keys leave the
        ' ByRef values unchanged; "ps=a.ps,doc=Memo" yields a.ps and Memo.
        For Each Arg As String In System.Environment.GetCommandLineArgs()
            Dim m As Match = Regex.Match(Arg, "ps=([^,]+)")
            If m.Success Then
                postscriptPath = m.Groups(1).Value
            End If

            m = Regex.Match(Arg, "doc=([^,]+)")
            If m.Success Then
                title = m.Groups(1).Value
            End If
        Next
    End Sub

End Module
