''' <summary>
''' Progress dialog whose cancel button aborts the upload via frmMain.stopWork.
''' </summary>
Public Class frmProgress
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    Private Sub cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel.Click
        frmMain.stopWork()
    End Sub
End Class
