''' <summary>
''' Shows the registration status that NETLock reports. Continue closes it, and loading goes on.
''' </summary>
Public Class frmStatus
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblStatus As New Label
    Friend WithEvents btnContinue As New Button

    Public Sub New(ByVal master As NETLock.Master)
        Me.Text = "Registration Status"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(360, 110)
        lblStatus.SetBounds(12, 12, 336, 50)
        ' The label reads strRegStatus once, here, so a later change to that field doesn't reach a
        ' form already built.
        lblStatus.Text = master.strRegStatus
        btnContinue.SetBounds(273, 75, 75, 23)
        btnContinue.Text = "Continue"
        btnContinue.DialogResult = DialogResult.OK
        Me.AcceptButton = btnContinue
        ' The same button is both accept and cancel, so Enter and Escape each close the dialog
        ' with OK.
        Me.CancelButton = btnContinue
        Me.Controls.Add(lblStatus)
        Me.Controls.Add(btnContinue)
    End Sub
End Class
