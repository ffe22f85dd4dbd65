<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class loginForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.prompt = New System.Windows.Forms.Label
        Me.usernameLabel = New System.Windows.Forms.Label
        Me.username = New System.Windows.Forms.TextBox
        Me.passwordLabel = New System.Windows.Forms.Label
        Me.password = New System.Windows.Forms.TextBox
        Me.ok = New System.Windows.Forms.Button
        Me.cancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'prompt
        '
        Me.prompt.Location = New System.Drawing.Point(12, 9)
        Me.prompt.Name = "prompt"
        Me.prompt.Size = New System.Drawing.Size(296, 32)
        '
        'usernameLabel
        '
        Me.usernameLabel.Location = New System.Drawing.Point(12, 50)
        Me.usernameLabel.Name = "usernameLabel"
        Me.usernameLabel.Size = New System.Drawing.Size(100, 20)
        Me.usernameLabel.Text = "Benutzername:"
        '
        'username
        '
        Me.username.Location = New System.Drawing.Point(118, 47)
        Me.username.Name = "username"
        Me.username.Size = New System.Drawing.Size(190, 20)
        '
        'passwordLabel
        '
        Me.passwordLabel.Location = New System.Drawing.Point(12, 76)
        Me.passwordLabel.Name = "passwordLabel"
        Me.passwordLabel.Size = New System.Drawing.Size(100, 20)
        Me.passwordLabel.Text = "Passwort:"
        '
        'password
        '
        Me.password.Location = New System.Drawing.Point(118, 73)
        Me.password.Name = "password"
        Me.password.Size = New System.Drawing.Size(190, 20)
        Me.password.UseSystemPasswordChar = True
        '
        'ok
        '
        Me.ok.Location = New System.Drawing.Point(152, 106)
        Me.ok.Name = "ok"
        Me.ok.Size = New System.Drawing.Size(75, 23)
        Me.ok.Text = "OK"
        '
        'cancel
        '
        Me.cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancel.Location = New System.Drawing.Point(233, 106)
        Me.cancel.Name = "cancel"
        Me.cancel.Size = New System.Drawing.Size(75, 23)
        Me.cancel.Text = "Abbrechen"
        '
        'loginForm
        '
        Me.AcceptButton = Me.ok
        Me.CancelButton = Me.cancel
        Me.ClientSize = New System.Drawing.Size(320, 141)
        Me.Controls.Add(Me.prompt)
        Me.Controls.Add(Me.usernameLabel)
        Me.Controls.Add(Me.username)
        Me.Controls.Add(Me.passwordLabel)
        Me.Controls.Add(Me.password)
        Me.Controls.Add(Me.ok)
        Me.Controls.Add(Me.cancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "loginForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents prompt As System.Windows.Forms.Label
    Friend WithEvents usernameLabel As System.Windows.Forms.Label
    Friend WithEvents username As System.Windows.Forms.TextBox
    Friend WithEvents passwordLabel As System.Windows.Forms.Label
    Friend WithEvents password As System.Windows.Forms.TextBox
    Friend WithEvents ok As System.Windows.Forms.Button
    Friend WithEvents cancel As System.Windows.Forms.Button

End Class
