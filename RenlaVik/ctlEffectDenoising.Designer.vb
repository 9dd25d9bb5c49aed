<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectDenoising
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.chkFastApproximation = New System.Windows.Forms.CheckBox
        Me.nudAmplitude = New System.Windows.Forms.NumericUpDown
        Me.nudSharpness = New System.Windows.Forms.NumericUpDown
        Me.nudAnisotropy = New System.Windows.Forms.NumericUpDown
        Me.nudAlpha = New System.Windows.Forms.NumericUpDown
        Me.nudSigma = New System.Windows.Forms.NumericUpDown
        Me.nudDL = New System.Windows.Forms.NumericUpDown
        Me.nudDA = New System.Windows.Forms.NumericUpDown
        Me.nudGaussianPrecision = New System.Windows.Forms.NumericUpDown
        CType(Me.nudAmplitude, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSharpness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAnisotropy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAlpha, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSigma, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudGaussianPrecision, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(56, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Amplitude:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(158, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Sharpness:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Anisotropy:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(158, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Alpha:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(26, 54)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Sigma:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(158, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "DL:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(26, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(25, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "DA:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(27, 106)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 13)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Gaussian Precision:"
        '
        'chkFastApproximation
        '
        Me.chkFastApproximation.AutoSize = True
        Me.chkFastApproximation.Location = New System.Drawing.Point(161, 81)
        Me.chkFastApproximation.Name = "chkFastApproximation"
        Me.chkFastApproximation.Size = New System.Drawing.Size(115, 17)
        Me.chkFastApproximation.TabIndex = 8
        Me.chkFastApproximation.Text = "Fast Approximation"
        Me.chkFastApproximation.UseVisualStyleBackColor = True
        '
        'nudAmplitude
        '
        Me.nudAmplitude.Location = New System.Drawing.Point(88, 0)
        Me.nudAmplitude.Name = "nudAmplitude"
        Me.nudAmplitude.Size = New System.Drawing.Size(47, 20)
        Me.nudAmplitude.TabIndex = 9
        Me.nudAmplitude.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'nudSharpness
        '
        Me.nudSharpness.DecimalPlaces = 1
        Me.nudSharpness.Location = New System.Drawing.Point(224, 0)
        Me.nudSharpness.Name = "nudSharpness"
        Me.nudSharpness.Size = New System.Drawing.Size(49, 20)
        Me.nudSharpness.TabIndex = 10
        Me.nudSharpness.Value = New Decimal(New Integer() {2, 0, 0, 65536})
        '
        'nudAnisotropy
        '
        Me.nudAnisotropy.DecimalPlaces = 2
        Me.nudAnisotropy.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAnisotropy.Location = New System.Drawing.Point(88, 26)
        Me.nudAnisotropy.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAnisotropy.Name = "nudAnisotropy"
        Me.nudAnisotropy.Size = New System.Drawing.Size(47, 20)
        Me.nudAnisotropy.TabIndex = 11
        Me.nudAnisotropy.Value = New Decimal(New Integer() {9, 0, 0, 65536})
        '
        'nudAlpha
        '
        Me.nudAlpha.DecimalPlaces = 1
        Me.nudAlpha.Location = New System.Drawing.Point(224, 26)
        Me.nudAlpha.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudAlpha.Name = "nudAlpha"
        Me.nudAlpha.Size = New System.Drawing.Size(49, 20)
        Me.nudAlpha.TabIndex = 12
        Me.nudAlpha.Value = New Decimal(New Integer() {1, 0, 0, 65536})
        '
        'nudSigma
        '
        Me.nudSigma.DecimalPlaces = 1
        Me.nudSigma.Location = New System.Drawing.Point(88, 52)
        Me.nudSigma.Name = "nudSigma"
        Me.nudSigma.Size = New System.Drawing.Size(47, 20)
        Me.nudSigma.TabIndex = 13
        Me.nudSigma.Value = New Decimal(New Integer() {15, 0, 0, 65536})
        '
        'nudDL
        '
        Me.nudDL.DecimalPlaces = 1
        Me.nudDL.Location = New System.Drawing.Point(224, 52)
        Me.nudDL.Name = "nudDL"
        Me.nudDL.Size = New System.Drawing.Size(49, 20)
        Me.nudDL.TabIndex = 14
        Me.nudDL.Value = New Decimal(New Integer() {8, 0, 0, 65536})
        '
        'nudDA
        '
        Me.nudDA.Location = New System.Drawing.Point(88, 78)
        Me.nudDA.Name = "nudDA"
        Me.nudDA.Size = New System.Drawing.Size(47, 20)
        Me.nudDA.TabIndex = 15
        Me.nudDA.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'nudGaussianPrecision
        '
        Me.nudGaussianPrecision.Location = New System.Drawing.Point(133, 104)
        Me.nudGaussianPrecision.Name = "nudGaussianPrecision"
        Me.nudGaussianPrecision.Size = New System.Drawing.Size(49, 20)
        Me.nudGaussianPrecision.TabIndex = 16
        Me.nudGaussianPrecision.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'ctlEffectDenoising
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudGaussianPrecision)
        Me.Controls.Add(Me.nudDA)
        Me.Controls.Add(Me.nudDL)
        Me.Controls.Add(Me.nudSigma)
        Me.Controls.Add(Me.nudAlpha)
        Me.Controls.Add(Me.nudAnisotropy)
        Me.Controls.Add(Me.nudSharpness)
        Me.Controls.Add(Me.nudAmplitude)
        Me.Controls.Add(Me.chkFastApproximation)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctlEffectDenoising"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.nudAmplitude, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSharpness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAnisotropy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAlpha, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSigma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudGaussianPrecision, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkFastApproximation As System.Windows.Forms.CheckBox
    Friend WithEvents nudAmplitude As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudSharpness As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAnisotropy As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAlpha As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudSigma As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudDL As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudDA As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudGaussianPrecision As System.Windows.Forms.NumericUpDown
End Class
