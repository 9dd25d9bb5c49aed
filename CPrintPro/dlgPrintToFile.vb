''' <summary>
''' Asks where and how Print to File writes the pages: folder, file name, first number and digits
''' of the counter, file type, DPI, JPEG quality and TIFF compression.
''' </summary>
Public Class dlgPrintToFile
    Inherits System.Windows.Forms.Form

    Friend WithEvents nudDPI As New NumericUpDown()
    Friend WithEvents nudCountStart As New NumericUpDown()
    Friend WithEvents nudDigits As New NumericUpDown()
    Friend WithEvents nudJQuality As New NumericUpDown()
    Friend WithEvents cmbFileType As New ComboBox()
    Friend WithEvents cmbTiffCompression As New ComboBox()
    Friend WithEvents dlgFolderBr As New FolderBrowserDialog()
    Friend WithEvents tbxFolder As New TextBox()
    Friend WithEvents btnBrowse As New Button()
    Friend WithEvents tbxFileName As New TextBox()
    Friend WithEvents btnOK As New Button()
    Friend WithEvents btnCancel As New Button()

    Public Sub New()
        Me.SuspendLayout()
        ' Each AddRow call puts a caption and its control on row r at y = 10 + 32r, so row 0 holds
        ' the folder box and the control on row 7 ends at y 256, above OK and Cancel at 280.
        AddRow(0, "Folder", tbxFolder)
        ' Read-only, so the folder comes only from the browser; that keeps this text equal to
        ' dlgFolderBr.SelectedPath, the value btnOK_Click checks.
        tbxFolder.ReadOnly = True
        ' Width is set after AddRow, whose SetBounds would otherwise reset it to 120; at x 110 and
        ' 170 wide, the box ends at 280, which leaves room for the browse button at 286.
        tbxFolder.Width = 170
        btnBrowse.Text = "..."
        btnBrowse.SetBounds(286, 10, 30, 22)
        Me.Controls.Add(btnBrowse)
        AddRow(1, "File name", tbxFileName)
        tbxFileName.Text = "page"
        AddRow(2, "File type", cmbFileType)
        cmbFileType.DropDownStyle = ComboBoxStyle.DropDownList
        cmbFileType.Items.AddRange(New Object() {"jpeg", "tiff", "bmp", "png", "gif"})
        cmbFileType.SelectedIndex = 0
        AddRow(3, "DPI", nudDPI)
        nudDPI.Minimum = 10
        ' Maximum is raised before Value because, with the default Maximum of 100, assigning 300
        ' would throw ArgumentOutOfRangeException.
        nudDPI.Maximum = 1200
        nudDPI.Value = 300
        AddRow(4, "First number", nudCountStart)
        ' Minimum stays at its default of 0, so the counter may start anywhere from 0 to 1000000.
        nudCountStart.Maximum = 1000000
        nudCountStart.Value = 1
        AddRow(5, "Digits", nudDigits)
        nudDigits.Minimum = 1
        nudDigits.Maximum = 9
        nudDigits.Value = 3
        AddRow(6, "JPEG quality", nudJQuality)
        nudJQuality.Minimum = 1
        nudJQuality.Maximum = 100
        nudJQuality.Value = 90
        AddRow(7, "TIFF compression", cmbTiffCompression)
        cmbTiffCompression.DropDownStyle = ComboBoxStyle.DropDownList
        cmbTiffCompression.Items.AddRange(New Object() {"none", "RLE", "LZW"})
        ' Index 2 selects LZW.
        cmbTiffCompression.SelectedIndex = 2
        btnOK.Text = "OK"
        btnOK.SetBounds(160, 280, 75, 23)
        btnCancel.Text = "Cancel"
        btnCancel.DialogResult = DialogResult.Cancel
        btnCancel.SetBounds(241, 280, 75, 23)
        Me.Controls.AddRange(New Control() {btnOK, btnCancel})
        ' Enter goes through btnOK_Click, so it gets the same folder check as a click.
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(330, 315)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Text = "Print to File"
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Puts the caption at x 10, 4 pixels below its control at x 110; for row 3 (DPI) the label is
    ''' at y 110 and the spinner at y 106.
    ''' </summary>
    Private Sub AddRow(ByVal row As Integer, ByVal caption As String, ByVal ctl As Control)
        Dim lbl As New Label()
        lbl.Text = caption
        lbl.SetBounds(10, 14 + row * 32, 100, 20)
        ctl.SetBounds(110, 10 + row * 32, 120, 22)
        Me.Controls.AddRange(New Control() {lbl, ctl})
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        If dlgFolderBr.ShowDialog(Me) = DialogResult.OK Then tbxFolder.Text = dlgFolderBr.SelectedPath
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Without a folder the pages have nowhere to go, so the dialog stays open while one is
        ' picked. OK carries no DialogResult of its own: on Mono, a result set before the folder
        ' browser runs ends this dialog with Cancel.
        If dlgFolderBr.SelectedPath = "" Then
            ' Even when a folder is picked here, the dialog stays open, so the user presses OK a
            ' second time.
            btnBrowse.PerformClick()
        Else
            Me.DialogResult = DialogResult.OK
        End If
    End Sub
End Class
