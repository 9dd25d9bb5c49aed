''' <summary>
''' The program's name and version, and OK.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblName As New Label
    Friend WithEvents btnOK As New Button

    Public Sub New()
        Me.Text = "About"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(260, 90)
        lblName.SetBounds(12, 12, 236, 30)
        lblName.Text = "Ez-PicPrint 3.2"
        btnOK.SetBounds(173, 55, 75, 23)
        btnOK.Text = "OK"
        ' With DialogResult set, a click closes the window when it is shown with ShowDialog; the
        ' Click handler's Close also covers a window opened with Show.
        btnOK.DialogResult = DialogResult.OK
        Me.AcceptButton = btnOK
        ' Esc triggers OK as well, so both keys close the window the same way.
        Me.CancelButton = btnOK
        Me.Controls.Add(lblName)
        Me.Controls.Add(btnOK)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class
