Imports System.Reflection

' Plays the user of Faxprinter for the tests. Started as "FaxprinterTests.exe ps=<file>,doc=<title>",
' it runs Faxprinter's own entry point in this process, so that the program reads that command line,
' and works its windows from a timer. Environment:
'   FAXTEST_STEPS  steps "form:action[:value]...", split by ";": loginForm:ok:<user>:<password>,
'                  loginForm:cancel, frmMain:send:<recipient>, frmMain:menu:<item>, frmMain:dblclick,
'                  frmProgress:cancel, frmProgress:wait (does nothing). A step waits until its form
'                  is the top one.
'   FAXTEST_LOGIN  "<user>:<password>", stored as the program's sign-in before the first start.
'   FAXTEST_LOG    the file the run writes what it sees to: START and EXIT, each message box (BOX),
'                  the login prompt (LOGIN) and the main window (MAIN) as a step finds them, and
'                  each step (STEP). A restarted program goes on with the steps that are left.
' Message boxes are closed as they come; with no steps left, the main window is closed too.
Module Driver

    Friend log As String = Environment.GetEnvironmentVariable("FAXTEST_LOG")
    Friend steps As New List(Of String)
    Private acting As Boolean

    Sub Main(ByVal args As String())
        Dim program As Assembly = GetType(Faxprinter.frmMain).Assembly
        Dim login As String = Environment.GetEnvironmentVariable("FAXTEST_LOGIN")
        If login IsNot Nothing And Not File.Exists(log) Then
            Dim settings As Configuration.ApplicationSettingsBase = program.GetType("Faxprinter.My.MySettings").GetProperty("Default").GetValue(Nothing)
            settings("Login") = login.Split(":"c)(0)
            settings("PasswordMd5") = Faxprinter.FaxprinterSession.MD5HexDigest(login.Split(":"c)(1))
            settings.Save()
        End If
        Report("START")
        Dim taken As Integer = File.ReadLines(log).Count(Function(line) line.StartsWith("STEP "))
        steps = Environment.GetEnvironmentVariable("FAXTEST_STEPS").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries).Skip(taken).ToList()
        Watch()
        program.EntryPoint.Invoke(Nothing, New Object() {args})
        Report("EXIT")
    End Sub

    Friend Function Watch() As Timer
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, AddressOf Look
        timer.Start()
        Return timer
    End Function

    Friend Sub Report(ByVal line As String)
        File.AppendAllText(log, line & vbLf)
    End Sub

    Private Function Find(ByVal form As Form, ByVal name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    Private Sub Look(ByVal sender As Object, ByVal e As EventArgs)
        Dim form As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
        If form Is Nothing Or acting Then Exit Sub

        If form.GetType().Name = "MessageBoxForm" Then
            Report("BOX " & form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form))
            form.Close()
        ElseIf steps.Count > 0 AndAlso steps(0).StartsWith(form.Name & ":") AndAlso Ready(form) Then
            Dim words As String() = steps(0).Split(":"c)
            If form.Name = "loginForm" Then Report("LOGIN " & Find(form, "prompt").Text)
            If form.Name = "frmMain" Then ReportMain(form)
            Report("STEP " & steps(0))
            steps.RemoveAt(0)
            ' From a timer of its own, so that what the step raises reaches the program as a click's would.
            acting = True
            Dim once As New Timer With {.Interval = 1}
            AddHandler once.Tick, Sub()
                                      once.Dispose()
                                      Act(form, words)
                                  End Sub
            once.Start()
        ElseIf steps.Count = 0 And form.Name = "frmMain" And form.Enabled Then
            ReportMain(form)
            form.Close()
        End If
    End Sub

    ' The progress window is worked once a part of the upload has gone, past the 5 % it starts at.
    Private Function Ready(ByVal form As Form) As Boolean
        Return form.Name <> "frmProgress" OrElse CType(Find(form, "progressBar"), ProgressBar).Value > 5
    End Function

    Private Sub ReportMain(ByVal form As Form)
        Report("MAIN " & Find(form, "label").Text & "|" & String.Join(",", CType(Find(form, "recipientBox"), ComboBox).Items.Cast(Of Object)()))
    End Sub

    Private Sub Act(ByVal form As Form, ByVal words As String())
        acting = False
        Select Case words(1)
            Case "ok"
                Find(form, "username").Text = words(2)
                Find(form, "password").Text = words(3)
                CType(Find(form, "ok"), Button).PerformClick()
            Case "cancel"
                CType(Find(form, "cancel"), Button).PerformClick()
            Case "send"
                Find(form, "recipientBox").Text = words(2)
                CType(Find(form, "deliverButton"), Button).PerformClick()
            Case "menu"
                Dim menus As IEnumerable(Of ToolStripMenuItem) = form.MainMenuStrip.Items.Cast(Of ToolStripMenuItem)()
                menus.SelectMany(Function(menu) menu.DropDownItems.Cast(Of ToolStripItem)()).First(Function(item) item.Name = words(2)).PerformClick()
            Case "dblclick"
                GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, New Object() {EventArgs.Empty})
        End Select
    End Sub

End Module
