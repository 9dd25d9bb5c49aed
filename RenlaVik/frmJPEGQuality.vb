''' <summary>
''' Modal dialog that returns OK or Cancel through DialogResult; ShowProfileOption enlarges it and
''' reveals an embed-profile checkbox, and checking that box asks for a file whose path is then
''' shown in the checkbox text.
''' </summary>
Public Class frmJPEGQuality

    Public Sub ShowProfileOption()
        Me.Size += New Size(30, 40)
        ' Unchecking first does not open the file dialog, because the handler only acts when the
        ' box becomes checked.
        chkEmbedProfile.Checked = False
        chkEmbedProfile.Visible = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub chkEmbedProfile_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEmbedProfile.CheckedChanged
        If chkEmbedProfile.Checked Then
            If dlgOpen.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                chkEmbedProfile.Text = "Embed Profile:" & ControlChars.NewLine & dlgOpen.FileName
            Else
                ' Cancelling the file dialog unchecks the box, so it is never left checked without
                ' a chosen file; the earlier path text stays.
                chkEmbedProfile.Checked = False
            End If
        End If
    End Sub
End Class
