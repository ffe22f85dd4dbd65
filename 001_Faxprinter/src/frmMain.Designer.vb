<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
	Inherits System.Windows.Forms.Form

	'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.label = New System.Windows.Forms.Label
        Me.deliverButton = New System.Windows.Forms.Button
        Me.recipientBox = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.SpezialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.clearMRUmenuitem = New System.Windows.Forms.ToolStripMenuItem
        Me.AnmeldedatenÄndernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'label
        '
        resources.ApplyResources(Me.label, "label")
        Me.label.Name = "label"
        '
        'deliverButton
        '
        resources.ApplyResources(Me.deliverButton, "deliverButton")
        Me.deliverButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.deliverButton.Name = "deliverButton"
        Me.deliverButton.UseVisualStyleBackColor = True
        '
        'recipientBox
        '
        resources.ApplyResources(Me.recipientBox, "recipientBox")
        Me.recipientBox.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.recipientBox.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.recipientBox.FormattingEnabled = True
        Me.recipientBox.Name = "recipientBox"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Name = "Label1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Name = "Label2"
        '
        'MenuStrip1
        '
        resources.ApplyResources(Me.MenuStrip1, "MenuStrip1")
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SpezialToolStripMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        '
        'SpezialToolStripMenuItem
        '
        resources.ApplyResources(Me.SpezialToolStripMenuItem, "SpezialToolStripMenuItem")
        Me.SpezialToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.clearMRUmenuitem, Me.AnmeldedatenÄndernToolStripMenuItem})
        Me.SpezialToolStripMenuItem.Name = "SpezialToolStripMenuItem"
        '
        'clearMRUmenuitem
        '
        resources.ApplyResources(Me.clearMRUmenuitem, "clearMRUmenuitem")
        Me.clearMRUmenuitem.Name = "clearMRUmenuitem"
        '
        'AnmeldedatenÄndernToolStripMenuItem
        '
        resources.ApplyResources(Me.AnmeldedatenÄndernToolStripMenuItem, "AnmeldedatenÄndernToolStripMenuItem")
        Me.AnmeldedatenÄndernToolStripMenuItem.Name = "AnmeldedatenÄndernToolStripMenuItem"
        '
        'frmMain
        '
        Me.AcceptButton = Me.deliverButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.recipientBox)
        Me.Controls.Add(Me.deliverButton)
        Me.Controls.Add(Me.label)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.ShowIcon = False
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents label As System.Windows.Forms.Label
    Friend WithEvents deliverButton As System.Windows.Forms.Button
    Friend WithEvents recipientBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents SpezialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents clearMRUmenuitem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnmeldedatenÄndernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
