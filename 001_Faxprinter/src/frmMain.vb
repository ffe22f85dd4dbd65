Imports System
Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography

''' <summary>
''' ps holds the print job opened in AfterActivate; compressFile reads from its path.
''' </summary>
Public Class frmMain
    Dim ps As PostScript
    Dim recipient As String
    ''' <summary>
    ''' gzPath is set by compressFile on the GUI thread and read by transfer on the worker thread,
    ''' so compression must finish before the worker starts.
    ''' </summary>
    Dim gzPath As String
    ''' <summary>
    ''' This ID comes either from the login dialog or from a successful hash check in
    ''' deliverButton_Click; transfer resumes the server session with it.
    ''' </summary>
    Public faxprinterSessionId As String = Nothing

    Dim compressionThread As Thread
    ''' <summary>
    ''' workerThread runs transfer, and stopWork aborts it.
    ''' </summary>
    Dim workerThread As Thread

    ''' <summary>
    ''' Gzips the print job into a new temp file with a GUID name and registers that file in
    ''' managedFiles, synchronously, before deliverButton_Click starts the worker.
    ''' </summary>
    Private Sub compressFile()
        Dim gzStream As System.IO.Compression.GZipStream
        Dim inputStream As FileStream = File.Open(ps.path, FileMode.Open)
        gzPath = FileIO.SpecialDirectories.Temp & "\" + Guid.NewGuid().ToString() + ".ps.gz"
        My.Application.managedFiles.Add(gzPath)
        ' CreateNew throws if a file with that name already exists.
        Dim outputStream As FileStream = File.Open(gzPath, FileMode.CreateNew, FileAccess.ReadWrite)

        gzStream = New System.IO.Compression.GZipStream(outputStream, System.IO.Compression.CompressionMode.Compress)

        Dim bufSize As Integer = 4096
        ' Small jobs shrink the read size, e.g. a 1000-byte job is read with a count of 1000; an
        ' empty job reads 0 bytes and exits at once.
        If inputStream.Length < bufSize Then bufSize = inputStream.Length

        Dim buf(bufSize) As Byte
        Dim read As Integer

        Do
            read = inputStream.Read(buf, 0, bufSize)
            ' Read returns 0 only at the end of the stream.
            If read = 0 Then Exit Do

            gzStream.Write(buf, 0, read)
        Loop

        ' Closing the GZipStream writes the remaining compressed data and closes outputStream with
        ' it, which must happen before transfer reopens gzPath.
        gzStream.Close()
        inputStream.Close()
    End Sub

    ''' <summary>
    ''' Called by frmProgress's cancel button; the abort raises ThreadAbortException inside
    ''' transfer, which routes to progressCanceled.
    ''' </summary>
    Public Sub stopWork()
        workerThread.Abort()
        frmProgress.Close()
    End Sub

    Private Sub frmMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        ' Explodieren ohne Rücksicht auf Verluste. Commit!
        Try
            ' The exception is thrown on purpose and passed straight to UnhandledExceptionHandler
            ' with exitApplication set to False.
            Throw New DivideByZeroException
        Catch ex As Exception
            Dim ueh As New UnhandledExceptionHandler
            Dim uee As New Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs(False, ex)
            ueh.Handle(Me, uee)
        End Try
    End Sub

    ''' <summary>
    ''' Runs from Load: asks for credentials when none are stored, then loads the print job, sets
    ''' the label and fills the recipient box from the MRU setting.
    ''' </summary>
    Private Sub AfterActivate()
        Dim username As String = My.Settings.Login
        Dim password As String = Nothing
        Dim pwd_hash As String = My.Settings.PasswordMd5

        Dim nonce As String = ""
        Dim hash As String = ""

        ' Either an empty login or an empty stored hash brings up the login dialog.
        If username = "" Or pwd_hash = "" Then
            loginForm.username.Text = username
            Select Case (loginForm.ShowDialog())
                Case DialogResult.Cancel
                    MsgBox(String.Format(My.Resources.Localizable.InitialAuthenticationCancelled, My.Application.Info.CompanyName), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.Localizable.ApplicationTitle)
                    Me.Close()
                    Exit Sub

                Case DialogResult.OK
                    username = loginForm.username.Text
                    password = loginForm.password.Text
                    faxprinterSessionId = loginForm.tempSessionId
                    My.Settings.Login = username
                    ' Only the MD5 hex digest of the password is persisted, never the password
                    ' itself.
                    My.Settings.PasswordMd5 = FaxprinterSession.MD5HexDigest(password)
                    My.Settings.Save()
            End Select
        End If

        Dim ticket As String = ""
        Dim pspath As String = ""
        If System.Diagnostics.Debugger.IsAttached Then
            pspath = "C:\Sysadex\Dev\Faxdrucker\Faxprinter\Test\one_page.ps"
            ticket = "Test fax"
        Else
            dispatcher.GetDispatcherInformation(pspath, ticket)
        End If

        ps = New PostScript(pspath)
        If File.Exists(ps.path) Then
            ' The print job joins managedFiles alongside the compressed copy made later.
            My.Application.managedFiles.Add(ps.path)

            ' build label text
            Dim labelText As String = ""
            ' The label format takes the ticket as {0} and the page count as {1}; a 3-page job
            ' uses PageN.
            If ps.pages = 1 Then
                labelText = My.Resources.Localizable.Page1
            Else
                labelText = My.Resources.Localizable.PageN
            End If

            label.Text = String.Format(labelText, ticket, ps.pages)
        Else
            MsgBox(My.Resources.Localizable.Usage, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.Localizable.ApplicationTitle)
            Me.Close()
        End If
 
        Dim recentRecipients As String = My.Settings().MRURecipients
        ' Recipients are stored colon-separated, and RemoveEmptyEntries drops gaps, so "a::b"
        ' yields a and b and an empty setting adds nothing.
        Dim recipientList As String() = recentRecipients.Split(":".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
        ' This loop variable is a local and leaves the recipient field unchanged.
        For Each recipient As String In recipientList
            recipientBox.Items.Add(recipient)
        Next
    End Sub

    Private Sub main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AfterActivate()
    End Sub

    ' Methods from here run in non-GUI thread

    Private Sub transfer()
        Dim username As String = My.Settings.Login
        Dim password_md5 As String = My.Settings.PasswordMd5
        ' Resumes the session, streams the gzip file as base64 chunks with progress updates, then
        ' ends the transfer and sends it to the chosen recipient.
        Dim session = FaxprinterSession.ResumeSession(faxprinterSessionId)
        If faxprinterSessionId = Nothing Then

        End If

        Dim fstream As FileStream = File.Open(gzPath, FileMode.Open)
        Dim file_size As Integer = fstream.Length

        ' A VB array bound is the upper index, so a 5000-byte file gives 5000/10 = 500, a 501-byte
        ' buffer, and about ten chunks.
        Dim buf(fstream.Length / 10) As Byte
        Dim bytes_read As Integer
        Dim sent As String
        Dim bytes_sent As Integer = 0

        updateProgress(5)
        Try
            session.startTransfer()
            ' Do…Loop While tests after the body, so the last pass reads zero bytes and hands an
            ' empty chunk to transferBase64.
            Do
                bytes_read = fstream.Read(buf, 0, buf.Length)
                bytes_sent += bytes_read
                sent = Convert.ToBase64String(buf, 0, bytes_read)
                session.transferBase64(sent)
                ' For example, 2500 of 5000 bytes sent reports 50.
                updateProgress((bytes_sent / file_size) * 100)
            Loop While bytes_read > 0
            buf = Nothing
            session.endTransfer()
            session.send(recipient)
            progressFinished()
        Catch x As ThreadAbortException
            progressCanceled()
        Catch x As Exception
            ' Only the GUI thread's exceptions reach My.Application's UnhandledException handler.
            BeginInvoke(New simpleDelegate(Sub() My.Application.MyApplication_UnhandledException(Me, New Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs(True, x))))
        Finally
            ' The stream is closed on success, on cancellation and on error alike.
            fstream.Close()
        End Try
    End Sub

    Public Delegate Sub simpleDelegate()
    Public Delegate Sub IntegerParameterDelegate(ByVal value As Integer)

    ''' <summary>
    ''' Re-posts itself onto the GUI thread if needed, then closes the progress form, hides this
    ''' form, confirms success and exits.
    ''' </summary>
    Private Sub progressFinished()
        If InvokeRequired Then
            BeginInvoke(New simpleDelegate(AddressOf progressFinished))
        Else
            frmProgress.Close()
            Me.Hide()
            MsgBox(My.Resources.Localizable.FaxDispatchedSuccessfully, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, My.Resources.Localizable.ApplicationTitle)
            ' Mono ignores Close() on a disabled form; deliverButton_Click disabled it.
            Me.Enabled = True
            Me.Close()
        End If
    End Sub

    Private Sub progressCanceled()
        If InvokeRequired Then
            BeginInvoke(New simpleDelegate(AddressOf progressCanceled))
        Else
            MsgBox(My.Resources.Localizable.FaxDispatchCancelled, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Localizable.ApplicationTitle)
            Me.Enabled = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Marshals onto the GUI thread; values above 100 are not applied to the bar.
    ''' </summary>
    Private Sub updateProgress(ByVal percentage As Integer)
        If InvokeRequired Then
            BeginInvoke(New IntegerParameterDelegate(AddressOf updateProgress), percentage)
            Exit Sub
        End If

        If (percentage) <= 100 Then frmProgress.progressBar.Value = percentage
    End Sub

    ' Methods from here run in GUI thread

    Private Sub deliverButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles deliverButton.Click
        ' With no recipient, the user is returned to the box.
        If recipientBox.Text = "" Then
            recipientBox.Focus()
            Exit Sub
        End If
        recipient = recipientBox.Text
        ' A new recipient is appended to the MRU setting; the first one is stored without a
        ' separator, so the list never starts with a colon.
        If Not recipientBox.Items.Contains(recipientBox.Text) Then
            recipient = recipientBox.Text
            recipientBox.Items.Add(recipient)
            If My.Settings.MRURecipients.Length = 0 Then
                My.Settings.MRURecipients = recipient
            Else
                My.Settings.MRURecipients = My.Settings.MRURecipients + ":" + recipient
            End If
        End If

        ' The form stays disabled through login and transfer; progressFinished and
        ' progressCanceled enable it again.
        Me.Enabled = False
        Me.UseWaitCursor = True

        Dim salt As String
        Dim sessionId As String = Nothing
        ' The stored hash is tried first; if it fails, the dialog receives the salt through Tag,
        ' which is cleared again after either result.
        If FaxprinterSession.canAuthenticateWithHash(My.Settings.Login, My.Settings.PasswordMd5, salt, sessionId) Then
            faxprinterSessionId = sessionId
        Else
            loginForm.username.Text = My.Settings.Login
            loginForm.Tag = salt
            Select Case (loginForm.ShowDialog)
                Case DialogResult.Cancel
                    loginForm.Tag = Nothing
                    Me.Enabled = True
                    Me.UseWaitCursor = False
                    Exit Sub
                Case DialogResult.OK
                    loginForm.Tag = Nothing
                    My.Settings.Login = loginForm.username.Text
                    My.Settings.PasswordMd5 = FaxprinterSession.MD5HexDigest(loginForm.password.Text)
                    My.Settings.Save()
                    faxprinterSessionId = loginForm.tempSessionId
                    Me.Show()
                    frmProgress.Show()
            End Select
        End If

        ' Compression must complete before the worker starts, since transfer opens gzPath
        ' immediately.
        compressFile()
        workerThread = New Thread(AddressOf transfer)
        workerThread.Start()
        frmProgress.Show()
        frmProgress.Update()
    End Sub

    Private Sub clearMRUmenuitem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles clearMRUmenuitem.Click
        recipientBox.Items.Clear()
        recipientBox.Focus()
        ' Clearing empties both the visible list and the persisted setting.
        My.Settings.MRURecipients = ""
    End Sub

    Public Sub New()
        MyBase.New()
        ' The MRU edits in deliverButton_Click and clearMRUmenuitem_Click are never explicitly
        ' saved, so they rely on settings being saved at exit.
        My.Application.SaveMySettingsOnExit = True

        ' Dieser Aufruf ist für den Designer erforderlich.
        Dim oldculture = My.Application.UICulture
        ' The culture changes before InitializeComponent so that the designer's localized
        ' resources load in German for that company name.
        If My.Application.Info.CompanyName.Equals("Orange") Then My.Application.ChangeUICulture("de-DE")
        InitializeComponent()
        Text = My.Resources.Localizable.ApplicationTitle

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Private Sub ZurücksetzenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clearing the stored credentials makes the restarted instance show the login dialog in
        ' AfterActivate.
        My.Settings.Login = ""
        My.Settings.PasswordMd5 = ""
        My.Settings.Save()

        Application.Restart()
    End Sub

    Private Sub AnmeldedatenÄndernToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnmeldedatenÄndernToolStripMenuItem.Click
        ' As above, a login prompt follows the restart.
        My.Settings.Login = ""
        My.Settings.PasswordMd5 = ""
        My.Settings.Save()

        ' The restarted program opens the same print job: this one must not delete it at shutdown.
        My.Application.managedFiles.Clear()
        Application.Restart()
    End Sub
End Class
