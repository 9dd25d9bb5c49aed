<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectGaussianNoise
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
        Me.nudMean = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nudVariance = New System.Windows.Forms.NumericUpDown()
        Me.chkMonochromatic = New System.Windows.Forms.CheckBox()
        CType(Me.nudMean, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Mean:"
        '
        'nudMean
        '
        Me.nudMean.Location = New System.Drawing.Point(84, 57)
        Me.nudMean.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudMean.Name = "nudMean"
        Me.nudMean.Size = New System.Drawing.Size(63, 20)
        Me.nudMean.TabIndex = 2
        Me.nudMean.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Variance:"
        '
        'nudVariance
        '
        Me.nudVariance.DecimalPlaces = 1
        Me.nudVariance.Location = New System.Drawing.Point(84, 20)
        Me.nudVariance.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nudVariance.Name = "nudVariance"
        Me.nudVariance.Size = New System.Drawing.Size(63, 20)
        Me.nudVariance.TabIndex = 5
        Me.nudVariance.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'chkMonochromatic
        '
        Me.chkMonochromatic.AutoSize = True
        Me.chkMonochromatic.Location = New System.Drawing.Point(30, 95)
        Me.chkMonochromatic.Name = "chkMonochromatic"
        Me.chkMonochromatic.Size = New System.Drawing.Size(99, 17)
        Me.chkMonochromatic.TabIndex = 6
        Me.chkMonochromatic.Text = "Monochromatic"
        Me.chkMonochromatic.UseVisualStyleBackColor = True
        '
        'ctlEffectGaussianNoise
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkMonochromatic)
        Me.Controls.Add(Me.nudVariance)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.nudMean)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctlEffectGaussianNoise"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.nudMean, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudVariance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudMean As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nudVariance As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkMonochromatic As System.Windows.Forms.CheckBox

End Class
