''' <summary>
''' Asks for the ICC profile file, in txtFile; it starts with the current DefProfile. Blank means none.
''' </summary>
Public Class frmICCProfile
    Inherits System.Windows.Forms.Form
    Friend WithEvents txtFile As New TextBox
    Friend WithEvents btnBrowse As New Button
    Friend WithEvents btnOK As New Button
    Friend WithEvents btnCancel As New Button
    Friend WithEvents dlgOpen As New OpenFileDialog

    Public Sub New()
        Me.Text = "Set ICC Profile"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(400, 75)
        txtFile.SetBounds(12, 12, 295, 20)
        ' DefProfile is Nothing until a profile is chosen or LoadSettings reads one; assigning
        ' Nothing to Text leaves the box empty.
        txtFile.Text = DefProfile
        btnBrowse.SetBounds(313, 10, 75, 23)
        btnBrowse.Text = "Browse..."
        btnOK.SetBounds(232, 42, 75, 23)
        btnOK.Text = "OK"
        ' OK and Cancel close the dialog through their DialogResult alone, with no Click handler.
        btnOK.DialogResult = DialogResult.OK
        btnCancel.SetBounds(313, 42, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        ' The first filter entry, shown by default, lists .icc and .icm files together; the second
        ' shows every file.
        dlgOpen.Filter = "ICC Profiles (*.icc;*.icm)|*.icc;*.icm|All Files (*.*)|*.*"
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {txtFile, btnBrowse, btnOK, btnCancel})
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        ' A cancelled browse leaves the typed or earlier path in place.
        If dlgOpen.ShowDialog(Me) = DialogResult.OK Then txtFile.Text = dlgOpen.FileName
    End Sub
End Class
