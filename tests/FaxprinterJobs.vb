' Faxprinter's jobs, each run as the printer port starts the program, with the Driver as its user
' and the fax service stand-in behind http_proxy.
Public Class FaxprinterJobs
    Implements IClassFixture(Of Services)

    ''' <summary>
    ''' xUnit's class fixture hands every test of this class the same instance; it gives fresh
    ''' folders, the service's folder with its outbox and reports, and the ports to reach it on.
    ''' </summary>
    Private ReadOnly services As Services

    Sub New(ByVal services As Services)
        Me.services = services
    End Sub

    ' A PostScript file of so many pages, in a folder of its own.
    Private Function PostScriptFile(ByVal pages As Integer) As String
        ' The "%%Pages:" header does not count as a page, because PostScript counts only lines
        ' beginning "%%Page:", and the "s" breaks that match; for pages = 2 the loop writes
        ' "%%Page: 1 1" and "%%Page: 2 2", so the program sees 2.
        Dim text As String = "%!PS-Adobe-3.0" & vbLf & "%%Pages: " & pages & vbLf
        For page As Integer = 1 To pages
            text &= "%%Page: " & page & " " & page & vbLf & "showpage" & vbLf
        Next
        Dim file As String = Path.Combine(services.NewFolder(), "job.ps")
        IO.File.WriteAllText(file, text & "%%EOF" & vbLf)
        Return file
    End Function

    ' Large enough that the upload still runs for a while after the progress window first moves.
    Private Function LargeFile() As String
        Dim ps As String = Path.Combine(services.NewFolder(), "large.ps")
        ' A VB array bound is its last index, so this is 60,000,001 bytes; random bytes hardly
        ' compress, so the gzip upload the service unpacks stays about that large.
        Dim data(60000000) As Byte
        Call New Random().NextBytes(data)
        File.WriteAllBytes(ps, data)
        Return ps
    End Function

    ' Starts the program on a print job titled "Brief" and returns what the Driver saw; meanwhile is
    ' handed the log's path while the program runs.
    Private Function Run(ByVal ps As String, ByVal steps As String, Optional ByVal login As String = "anna:geheim",
                         Optional ByVal home As String = Nothing, Optional ByVal port As Integer = 0, Optional ByVal runs As Integer = 1,
                         Optional ByVal meanwhile As Action(Of String) = Nothing) As String()
        Dim log As String = Path.Combine(services.NewFolder(), "run.log")
        ' The test executable's Driver starts Faxprinter inside its own process; "ps=…,doc=Brief"
        ' goes in quotes as one argument, so a path with spaces stays whole.
        Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" ""ps={1},doc=Brief""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FaxprinterTests.exe"), ps))
        start.UseShellExecute = False
        ' Each run gets an empty home unless a test passes one, so only runs that share a home
        ' keep the stored sign-in and the recent recipients.
        start.EnvironmentVariables("HOME") = If(home, services.NewFolder())
        ' Lets Mono find files whose paths use Windows separators or a different letter case.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Port 0 means the fixture's usual service; the requests keep their own URLs, and the
        ' proxy sends them to whichever port is given here.
        start.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & If(port = 0, services.Port, port) & "/"
        start.EnvironmentVariables("FAXTEST_STEPS") = steps
        start.EnvironmentVariables("FAXTEST_LOG") = log
        ' With no login, the Driver stores no sign-in, and the program starts with whatever the
        ' home folder already holds.
        If login IsNot Nothing Then start.EnvironmentVariables("FAXTEST_LOGIN") = login
        Using program As Process = Process.Start(start)
            If meanwhile IsNot Nothing Then meanwhile(log)
            If Not program.WaitForExit(90000) Then program.Kill()
        End Using
        ' A restarted program goes on writing to the same log.
        For wait As Integer = 1 To 300
            If File.ReadLines(log).Count(Function(line) line = "EXIT") >= runs Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return File.ReadAllLines(log)
    End Function

    Private Function Outbox(ByVal recipient As String) As String()
        ' The service names each fax "<recipient>.<n>.ps", so "0301 234" matches "0301 234.1.ps".
        Return Directory.GetFiles(Path.Combine(services.Folder, "outbox"), recipient & ".*")
    End Function

    <Fact> Public Sub OpeningAPrintJobShowsTitleAndPageCount()
        ' The title is set in German quotes: „ opens it and U+201C closes it.
        Dim title As String = "MAIN Dokument „Brief" & ChrW(&H201C)
        Assert.Contains(title & ", 2 Seiten|", Run(PostScriptFile(2), ""))
        Assert.Contains(title & ", 1 Seite|", Run(PostScriptFile(1), ""))

        ' A print job that doesn't exist ends in the usage message alone, before any window opens.
        Dim missing As String() = Run("/nowhere/job.ps", "")
        Assert.Equal({"START", "BOX Aufruf: Faxprinter.exe ps=<PostScript-Datei>,doc=<Dokumenttitel>", "EXIT"}, missing)
    End Sub

    <Fact> Public Sub FirstSignInAsksUntilTheCredentialsAreRight()
        Dim home As String = services.NewFolder()
        ' With a fresh home and no stored login, the program asks at once; the wrong password
        ' brings the error prompt, and the right one goes on to the main window.
        Dim log As String() = Run(PostScriptFile(1), "loginForm:ok:anna:falsch;loginForm:ok:anna:geheim", Nothing, home)
        Assert.Equal({"LOGIN Bitte melden Sie sich mit Ihren Zugangsdaten an.", "LOGIN Benutzername oder Passwort ist falsch."}, log.Where(Function(line) line.StartsWith("LOGIN ")))
        Assert.Contains(log, Function(line) line.StartsWith("MAIN "))
        ' The stored login and hash sign in at the next start without asking.
        log = Run(PostScriptFile(1), "frmMain:send:0201", Nothing, home)
        Assert.DoesNotContain(log, Function(line) line.StartsWith("LOGIN "))
        Assert.Single(Outbox("0201"))

        ' With no home passed, nothing is stored, so the log runs START, LOGIN, STEP, then the box
        ' at index 3 and EXIT.
        log = Run(PostScriptFile(1), "loginForm:cancel", Nothing)
        Assert.StartsWith("BOX Ohne Anmeldung bei ", log(3))
        Assert.Equal("EXIT", log(4))
    End Sub

    <Fact> Public Sub SendingUploadsThePostScriptForTheRecipient()
        Dim ps As String = PostScriptFile(2)
        Dim bytes As Byte() = File.ReadAllBytes(ps)
        Dim sent As Integer = Directory.GetFiles(Path.Combine(services.Folder, "outbox")).Length
        ' An empty recipient sends nothing.
        Dim log As String() = Run(ps, "frmMain:send:;frmMain:send:0301 234")
        Assert.Contains("BOX Das Fax wurde erfolgreich versendet.", log)
        Assert.Equal(sent + 1, Directory.GetFiles(Path.Combine(services.Folder, "outbox")).Length)
        Assert.Equal(bytes, File.ReadAllBytes(Outbox("0301 234").Single()))
        Assert.False(File.Exists(ps))
    End Sub

    <Fact> Public Sub RefusedStoredSignInAsksAgainOnSend()
        ' "anna:alt" stores the wrong hash, so the stored sign-in is refused only when the send
        ' reaches the service.
        Dim log As String() = Run(PostScriptFile(1), "frmMain:send:0401;loginForm:ok:anna:geheim", "anna:alt")
        Assert.Contains("LOGIN Benutzername oder Passwort ist falsch.", log)
        Assert.Single(Outbox("0401"))

        ' The second run's last lines are MAIN and EXIT: after the cancel, the main window stays
        ' until the Driver, out of steps, closes it.
        log = Run(PostScriptFile(1), "frmMain:send:0402;loginForm:cancel", "olaf:pw")
        Assert.Contains("LOGIN Ihr Zugang zum Faxdienst ist nicht aktiv.", log)
        Assert.StartsWith("MAIN ", log(log.Length - 2))
        Assert.Empty(Outbox("0402"))
    End Sub

    <Fact> Public Sub CancellingTheUploadSendsNothing()
        ' The Driver cancels only once the bar has passed 5 %, so the upload is underway when it
        ' stops.
        Dim log As String() = Run(LargeFile(), "frmMain:send:0501;frmProgress:cancel")
        Assert.Equal({"BOX Der Faxversand wurde abgebrochen.", "EXIT"}, log.Skip(log.Length - 2))
        Assert.Empty(Outbox("0501"))
    End Sub

    <Fact> Public Sub RecentRecipientsComeBackAndCanBeCleared()
        Dim home As String = services.NewFolder()
        Run(PostScriptFile(1), "frmMain:send:0601", home:=home)
        Dim log As String() = Run(PostScriptFile(1), "frmMain:menu:clearMRUmenuitem", home:=home)
        ' Second run's log: START, MAIN with the recipient kept from the first run, STEP, then
        ' MAIN with the list empty, EXIT.
        Assert.EndsWith("|0601", log(1))
        Assert.EndsWith("|", log(3))
        Assert.EndsWith("|", Run(PostScriptFile(1), "", home:=home)(1))
    End Sub

    <Fact> Public Sub ChangingSignInDataRestartsIntoTheSignIn()
        ' After the sign-in the restarted program goes on with the same print job.
        Dim log As String() = Run(PostScriptFile(1), "frmMain:menu:AnmeldedatenÄndernToolStripMenuItem;loginForm:ok:anna:geheim", runs:=2)
        ' The Driver stores FAXTEST_LOGIN only while the log does not exist, so the restart, which
        ' finds the log, keeps what the change left; it skips the one STEP already in the log.
        Assert.Equal({"START", "MAIN", "STEP", "EXIT", "START", "LOGIN Bitte melden Sie sich mit Ihren Zugangsdaten an.", "STEP", "MAIN", "EXIT"},
                     log.Select(Function(line) If(line.StartsWith("LOGIN"), line, line.Split(" "c)(0))))
    End Sub

    <Fact> Public Sub ACrashIsReportedAndEndsTheProgram()
        Dim reports As String = Path.Combine(services.Folder, "reports")
        Dim fatal As String() = {"BOX Ein unerwarteter Fehler ist aufgetreten. Ein Fehlerbericht wurde gesendet; der Faxdrucker wird beendet.", "EXIT"}
        ' The double-click raises the crash, so after START, MAIN and STEP only the fatal box and
        ' EXIT follow.
        Dim log As String() = Run(PostScriptFile(1), "frmMain:dblclick")
        Assert.Equal(fatal, log.Skip(3))
        Dim report As XDocument = XDocument.Load(Directory.GetFiles(reports).Single())
        Assert.Equal("System.DivideByZeroException", report...<class>.Value)
        Assert.Equal(New DivideByZeroException().Message, report...<message>.Value)
        Assert.EndsWith(",doc=Brief", report...<arguments>.Elements().Last().Value)
        Assert.Equal("anna", report...<username>.Value)

        ' An upload that breaks off, as the service goes away, ends the same way.
        Dim port As Integer = services.Start("/dispatch.fcgi")
        Dim service As Process = services.started.Last()
        services.started.Remove(service)
        ' The poll waits up to 600 × 100 ms = 60 s, until the Driver has logged the progress step,
        ' which it takes only past 5 %, then kills the service in the middle of the upload.
        log = Run(LargeFile(), "frmMain:send:0801;frmProgress:wait", port:=port, meanwhile:=
            Sub(file)
                For wait As Integer = 1 To 600
                    If IO.File.Exists(file) AndAlso IO.File.ReadAllText(file).Contains("STEP frmProgress") Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                service.Kill()
            End Sub)
        Assert.Equal(fatal, log.Skip(log.Length - 2))
    End Sub

    <Fact> Public Sub AServiceErrorIsShown()
        ' The broken port answers with an HTTP error, and its status text, "Not Found", is what
        ' the message box shows.
        Dim log As String() = Run(PostScriptFile(1), "frmMain:send:0901;loginForm:cancel", port:=services.BrokenPort)
        Assert.Contains("BOX Der Faxdienst meldet einen Fehler: Not Found", log)
    End Sub

End Class
