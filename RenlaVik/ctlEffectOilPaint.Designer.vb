<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectOilPaint
    Inherits RenlaVik.ctlEffect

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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.nudBrushWidth = New System.Windows.Forms.NumericUpDown()
        Me.nudMaximumDensity = New System.Windows.Forms.NumericUpDown()
        CType(Me.nudBrushWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudMaximumDensity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Brush Width (1-200):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 78)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(128, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Maximum Density (0-255):"
        '
        'nudBrushWidth
        '
        Me.nudBrushWidth.Location = New System.Drawing.Point(160, 32)
        Me.nudBrushWidth.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nudBrushWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudBrushWidth.Name = "nudBrushWidth"
        Me.nudBrushWidth.Size = New System.Drawing.Size(52, 20)
        Me.nudBrushWidth.TabIndex = 2
        Me.nudBrushWidth.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'nudMaximumDensity
        '
        Me.nudMaximumDensity.Location = New System.Drawing.Point(160, 76)
        Me.nudMaximumDensity.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudMaximumDensity.Name = "nudMaximumDensity"
        Me.nudMaximumDensity.Size = New System.Drawing.Size(52, 20)
        Me.nudMaximumDensity.TabIndex = 3
        Me.nudMaximumDensity.Value = New Decimal(New Integer() {64, 0, 0, 0})
        '
        'ctlEffectOilPaint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudMaximumDensity)
        Me.Controls.Add(Me.nudBrushWidth)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctlEffectOilPaint"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.nudBrushWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudMaximumDensity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudBrushWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudMaximumDensity As System.Windows.Forms.NumericUpDown

End Class
