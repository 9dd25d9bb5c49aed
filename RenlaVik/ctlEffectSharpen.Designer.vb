<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectSharpen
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
        Me.nudSize = New System.Windows.Forms.NumericUpDown()
        Me.nudIntensity = New System.Windows.Forms.NumericUpDown()
        CType(Me.nudSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudIntensity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Size (1-100):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 78)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Intensity (0-1):"
        '
        'nudSize
        '
        Me.nudSize.Location = New System.Drawing.Point(105, 32)
        Me.nudSize.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSize.Name = "nudSize"
        Me.nudSize.Size = New System.Drawing.Size(52, 20)
        Me.nudSize.TabIndex = 2
        Me.nudSize.Value = New Decimal(New Integer() {3, 0, 0, 0})
        '
        'nudIntensity
        '
        Me.nudIntensity.DecimalPlaces = 2
        Me.nudIntensity.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudIntensity.Location = New System.Drawing.Point(105, 76)
        Me.nudIntensity.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudIntensity.Name = "nudIntensity"
        Me.nudIntensity.Size = New System.Drawing.Size(52, 20)
        Me.nudIntensity.TabIndex = 3
        Me.nudIntensity.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'ctlEffectSharpen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudIntensity)
        Me.Controls.Add(Me.nudSize)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctlEffectSharpen"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.nudSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudIntensity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudIntensity As System.Windows.Forms.NumericUpDown

End Class
