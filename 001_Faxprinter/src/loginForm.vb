Public Class loginForm

    ' The session that the last accepted sign-in opened.
    Public tempSessionId As String = Nothing

    ' The prompt is the reason that the caller put into Tag, or the plain request for credentials.
    Private Sub loginForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        Text = My.Resources.Localizable.LoginBox
        prompt.Text = If(Tag, My.Resources.Localizable.EnterCredentials)
        password.Text = ""
    End Sub

    Private Sub ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ok.Click
        Dim reason As String = Nothing
        If FaxprinterSession.canAuthenticateWithHash(username.Text, FaxprinterSession.MD5HexDigest(password.Text), reason, tempSessionId) Then
            DialogResult = DialogResult.OK
        Else
            prompt.Text = reason
        End If
    End Sub

End Class
