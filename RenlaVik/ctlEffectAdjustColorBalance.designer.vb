<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectAdjustColorBalance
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.nudGamma = New System.Windows.Forms.NumericUpDown
        Me.nudBrightness = New System.Windows.Forms.NumericUpDown
        Me.nudContrast = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        CType(Me.nudGamma, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBrightness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudContrast, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 97)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Gamma (0-10):"
        '
        'nudGamma
        '
        Me.nudGamma.DecimalPlaces = 1
        Me.nudGamma.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudGamma.Location = New System.Drawing.Point(148, 95)
        Me.nudGamma.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudGamma.Name = "nudGamma"
        Me.nudGamma.Size = New System.Drawing.Size(51, 20)
        Me.nudGamma.TabIndex = 2
        Me.nudGamma.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'nudBrightness
        '
        Me.nudBrightness.Location = New System.Drawing.Point(148, 21)
        Me.nudBrightness.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.nudBrightness.Name = "nudBrightness"
        Me.nudBrightness.Size = New System.Drawing.Size(51, 20)
        Me.nudBrightness.TabIndex = 10
        Me.nudBrightness.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'nudContrast
        '
        Me.nudContrast.Location = New System.Drawing.Point(148, 58)
        Me.nudContrast.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.nudContrast.Name = "nudContrast"
        Me.nudContrast.Size = New System.Drawing.Size(51, 20)
        Me.nudContrast.TabIndex = 8
        Me.nudContrast.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Brightness (-100-+100):"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Contrast (-100-+100):"
        '
        'ctlEffectAdjustColorBalance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudBrightness)
        Me.Controls.Add(Me.nudContrast)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nudGamma)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctlEffectAdjustColorBalance"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.nudGamma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBrightness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudContrast, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudGamma As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudBrightness As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudContrast As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
