''' <summary>
''' The small progress window shown while pages are generated.
''' </summary>
Public Class dlgProgress
    Inherits System.Windows.Forms.Form

    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

    Public Sub New()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        ' The bar sits 12 pixels in from the left and, being 203 wide, leaves 12 pixels on the
        ' right of the 227-pixel client area.
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 12)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(203, 16)
        Me.ClientSize = New System.Drawing.Size(227, 40)
        Me.Controls.Add(Me.ProgressBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "dlgProgress"
        Me.ShowInTaskbar = False
        Me.Text = "Generating pages..."
        ' TopMost keeps the window above the others, and ShowInTaskbar False keeps it off the
        ' taskbar.
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub
End Class
