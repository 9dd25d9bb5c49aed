<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlTextTool
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txtText = New System.Windows.Forms.TextBox
        Me.pnlText = New System.Windows.Forms.Panel
        Me.tmrCursor = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'txtText
        '
        Me.txtText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtText.Location = New System.Drawing.Point(0, 0)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.Size = New System.Drawing.Size(195, 188)
        Me.txtText.TabIndex = 0
        '
        'pnlText
        '
        Me.pnlText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlText.Location = New System.Drawing.Point(0, 0)
        Me.pnlText.Name = "pnlText"
        Me.pnlText.Size = New System.Drawing.Size(195, 188)
        Me.pnlText.TabIndex = 1
        '
        'tmrCursor
        '
        Me.tmrCursor.Enabled = True
        Me.tmrCursor.Interval = 150
        '
        'ctlTextTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.pnlText)
        Me.Controls.Add(Me.txtText)
        Me.DoubleBuffered = True
        Me.Name = "ctlTextTool"
        Me.Size = New System.Drawing.Size(195, 188)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents pnlText As System.Windows.Forms.Panel
    Friend WithEvents tmrCursor As System.Windows.Forms.Timer

End Class
