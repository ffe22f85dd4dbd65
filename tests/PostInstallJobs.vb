Imports FaxprinterPostInstall
Imports Microsoft.Win32

' FaxprinterPostInstall's jobs, run through modMain in this process. WMI is the stand-in's printer
' list; the registry is Mono's own.
Public Class PostInstallJobs

    Private Const Uninstall As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall"
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own printer list file.
    ''' </summary>
    Private ReadOnly printers As String = Path.GetTempFileName()

    Sub New()
        ' Creates the Uninstall key in Mono's registry, so it is there before the program looks at
        ' it.
        Registry.LocalMachine.CreateSubKey(Uninstall).Close()
        Environment.SetEnvironmentVariable("WMI_PRINTERS", printers)
    End Sub

    ' Runs the program's steps with no arguments, as the installer does, and returns the message boxes.
    Private Function Run(ByVal main As Action(Of String())) As String()
        ' No steps are loaded here, so the Driver's timer only closes the message boxes and logs
        ' each one as a BOX line; those lines are the result.
        Driver.log = Path.GetTempFileName()
        Using Driver.Watch()
            main(New String() {})
        End Using
        Return File.ReadAllLines(Driver.log)
    End Function

    <Fact> Public Sub RemovesExactlyTheOldFaxPrinters()
        ' Only the two names spelled exactly so go; "alvilio faxdrucker" stays, so the match is
        ' case-sensitive.
        File.WriteAllLines(printers, {"Alvilio Fax-Drucker", "alvilio faxdrucker", "Laser", "Alvilio Faxdrucker"})
        Assert.Empty(Run(AddressOf modMain.Main))
        Assert.Equal({"alvilio faxdrucker", "Laser"}, File.ReadAllLines(printers))
    End Sub

    <Fact> Public Sub AFailingQueryIsShownAndTheOtherStepsRun()
        ' Without the list file, the query fails with the file's not-found message as the only
        ' box, yet the vendor's uninstall entry is still removed.
        File.Delete(printers)
        Registry.LocalMachine.CreateSubKey(Uninstall & "\FaxOld").SetValue("URLInfoAbout", "http://www.printvendor.example")
        Assert.Equal({"BOX Could not find file """ & printers & """"}, Run(AddressOf modMain.Main))
        Assert.Null(Registry.LocalMachine.OpenSubKey(Uninstall & "\FaxOld"))
    End Sub

    ' Puts new-gui.exe and gui.exe in the program's folder and returns gui.exe's path.
    Private Function OldProgram() As String
        ' With no entry assembly, the folder of modMain's assembly is used.
        Dim folder As String = Path.GetDirectoryName(If(Reflection.Assembly.GetEntryAssembly(), GetType(modMain).Assembly).Location)
        File.WriteAllText(Path.Combine(folder, "new-gui.exe"), "new")
        File.WriteAllText(Path.Combine(folder, "gui.exe"), "old")
        Return Path.Combine(folder, "gui.exe")
    End Function

    <Fact> Public Sub CopiesTheNewProgramOverTheOld()
        Dim gui As String = OldProgram()
        Run(AddressOf modMain.Main)
        Assert.Equal("new", File.ReadAllText(gui))
    End Sub

    <Fact> Public Sub RemovesTheVendorsUninstallEntriesOnly()
        Registry.LocalMachine.CreateSubKey(Uninstall & "\FaxOld").SetValue("URLInfoAbout", "http://www.printvendor.example")
        Registry.LocalMachine.CreateSubKey(Uninstall & "\Other").SetValue("URLInfoAbout", "http://www.other.example")
        Run(AddressOf modMain.Main)
        Assert.Null(Registry.LocalMachine.OpenSubKey(Uninstall & "\FaxOld"))
        Assert.NotNull(Registry.LocalMachine.OpenSubKey(Uninstall & "\Other"))
        Registry.LocalMachine.DeleteSubKey(Uninstall & "\Other")
    End Sub

    <Fact> Public Sub AnElevatedRunDoesNoWork()
        Dim boxes As String() = {"BOX Doing no work, because an argument was specified, so we assume that we are elevated.", "BOX -E"}
        Assert.Equal(boxes, Run(Sub(args) modMain.ElevateUnlessElevated({"-E"})))

        ' A copy over gui.exe that is refused is such a step.
        Dim gui As String = OldProgram()
        ' On Linux, chattr +i makes gui.exe immutable, so copying over it fails; Finally clears
        ' the flag so that later tests can write it again.
        Process.Start("chattr", "+i " & gui).WaitForExit()
        Try
            Assert.Equal(boxes, Run(Sub(args) modMain.Main({"-E"})))
        Finally
            Process.Start("chattr", "-i " & gui).WaitForExit()
        End Try
    End Sub
End Class
