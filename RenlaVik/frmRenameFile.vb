''' <summary>
''' Asks for a file's new name, in txtFileName.
''' </summary>
Public Class frmRenameFile
    Inherits System.Windows.Forms.Form
    Friend WithEvents txtFileName As New TextBox
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button

    Public Sub New()
        Me.Text = "Rename File"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(320, 75)
        ' The box spans the client width less a 12-pixel margin on each side: 12 + 296 + 12 = 320.
        txtFileName.SetBounds(12, 12, 296, 20)
        btnOK.SetBounds(152, 42, 75, 23)
        btnOK.Text = "OK"
        ' With DialogResult set, a click closes the form when it was opened by ShowDialog and
        ' returns OK. AcceptButton and CancelButton below send Enter and Escape to these two
        ' buttons.
        btnOK.DialogResult = DialogResult.OK
        btnCancel.SetBounds(233, 42, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {txtFileName, btnOK, btnCancel})
    End Sub
End Class
