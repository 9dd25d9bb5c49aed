<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectSoftFocus
    Inherits RenlaVik.ctlEffect

    'ctlEffectSoftFocus overrides dispose to clean up the component list.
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
        Me.tbarBlurRadius = New System.Windows.Forms.TrackBar()
        Me.lblBlurRadius = New System.Windows.Forms.Label()
        Me.tbarEffectStrength = New System.Windows.Forms.TrackBar()
        Me.lblEffectStrength = New System.Windows.Forms.Label()
        Me.lblBrightness = New System.Windows.Forms.Label()
        Me.tbarBrightness = New System.Windows.Forms.TrackBar()
        Me.nudBrightness = New System.Windows.Forms.NumericUpDown()
        Me.nudEffectStrength = New System.Windows.Forms.NumericUpDown()
        Me.nudBlurRadius = New System.Windows.Forms.NumericUpDown()
        CType(Me.tbarBlurRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbarEffectStrength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbarBrightness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBrightness, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudEffectStrength, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudBlurRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbarBlurRadius
        '
        Me.tbarBlurRadius.BackColor = System.Drawing.SystemColors.Control
        Me.tbarBlurRadius.LargeChange = 2
        Me.tbarBlurRadius.Location = New System.Drawing.Point(90, 13)
        Me.tbarBlurRadius.Maximum = 20
        Me.tbarBlurRadius.Minimum = 1
        Me.tbarBlurRadius.Name = "tbarBlurRadius"
        Me.tbarBlurRadius.Size = New System.Drawing.Size(208, 45)
        Me.tbarBlurRadius.TabIndex = 3
        Me.tbarBlurRadius.TickFrequency = 2
        Me.tbarBlurRadius.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbarBlurRadius.Value = 10
        '
        'lblBlurRadius
        '
        Me.lblBlurRadius.AutoSize = True
        Me.lblBlurRadius.Location = New System.Drawing.Point(16, 10)
        Me.lblBlurRadius.Name = "lblBlurRadius"
        Me.lblBlurRadius.Size = New System.Drawing.Size(61, 13)
        Me.lblBlurRadius.TabIndex = 2
        Me.lblBlurRadius.Text = "Blur Radius"
        '
        'tbarEffectStrength
        '
        Me.tbarEffectStrength.LargeChange = 10
        Me.tbarEffectStrength.Location = New System.Drawing.Point(90, 54)
        Me.tbarEffectStrength.Maximum = 100
        Me.tbarEffectStrength.Name = "tbarEffectStrength"
        Me.tbarEffectStrength.Size = New System.Drawing.Size(208, 45)
        Me.tbarEffectStrength.TabIndex = 4
        Me.tbarEffectStrength.TickFrequency = 10
        Me.tbarEffectStrength.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbarEffectStrength.Value = 50
        '
        'lblEffectStrength
        '
        Me.lblEffectStrength.AutoSize = True
        Me.lblEffectStrength.Location = New System.Drawing.Point(16, 49)
        Me.lblEffectStrength.Name = "lblEffectStrength"
        Me.lblEffectStrength.Size = New System.Drawing.Size(78, 13)
        Me.lblEffectStrength.TabIndex = 7
        Me.lblEffectStrength.Text = "Effect Strength"
        '
        'lblBrightness
        '
        Me.lblBrightness.AutoSize = True
        Me.lblBrightness.Location = New System.Drawing.Point(16, 85)
        Me.lblBrightness.Name = "lblBrightness"
        Me.lblBrightness.Size = New System.Drawing.Size(56, 13)
        Me.lblBrightness.TabIndex = 10
        Me.lblBrightness.Text = "Brightness"
        '
        'tbarBrightness
        '
        Me.tbarBrightness.LargeChange = 20
        Me.tbarBrightness.Location = New System.Drawing.Point(90, 90)
        Me.tbarBrightness.Maximum = 200
        Me.tbarBrightness.Name = "tbarBrightness"
        Me.tbarBrightness.Size = New System.Drawing.Size(208, 45)
        Me.tbarBrightness.TabIndex = 5
        Me.tbarBrightness.TickFrequency = 20
        Me.tbarBrightness.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        Me.tbarBrightness.Value = 30
        '
        'nudBrightness
        '
        Me.nudBrightness.Location = New System.Drawing.Point(19, 101)
        Me.nudBrightness.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.nudBrightness.Name = "nudBrightness"
        Me.nudBrightness.Size = New System.Drawing.Size(65, 20)
        Me.nudBrightness.TabIndex = 2
        Me.nudBrightness.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'nudEffectStrength
        '
        Me.nudEffectStrength.Location = New System.Drawing.Point(19, 65)
        Me.nudEffectStrength.Name = "nudEffectStrength"
        Me.nudEffectStrength.Size = New System.Drawing.Size(65, 20)
        Me.nudEffectStrength.TabIndex = 1
        Me.nudEffectStrength.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'nudBlurRadius
        '
        Me.nudBlurRadius.Location = New System.Drawing.Point(19, 28)
        Me.nudBlurRadius.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.nudBlurRadius.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudBlurRadius.Name = "nudBlurRadius"
        Me.nudBlurRadius.Size = New System.Drawing.Size(65, 20)
        Me.nudBlurRadius.TabIndex = 0
        Me.nudBlurRadius.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'ctlEffectSoftFocus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblBlurRadius)
        Me.Controls.Add(Me.nudBlurRadius)
        Me.Controls.Add(Me.tbarBlurRadius)
        Me.Controls.Add(Me.tbarBrightness)
        Me.Controls.Add(Me.nudEffectStrength)
        Me.Controls.Add(Me.lblBrightness)
        Me.Controls.Add(Me.tbarEffectStrength)
        Me.Controls.Add(Me.lblEffectStrength)
        Me.Controls.Add(Me.nudBrightness)
        Me.Name = "ctlEffectSoftFocus"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.tbarBlurRadius, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbarEffectStrength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbarBrightness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBrightness, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudEffectStrength, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudBlurRadius, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbarBlurRadius As System.Windows.Forms.TrackBar
    Friend WithEvents lblBlurRadius As System.Windows.Forms.Label
    Friend WithEvents tbarEffectStrength As System.Windows.Forms.TrackBar
    Friend WithEvents lblEffectStrength As System.Windows.Forms.Label
    Friend WithEvents lblBrightness As System.Windows.Forms.Label
    Friend WithEvents tbarBrightness As System.Windows.Forms.TrackBar
    Friend WithEvents nudBrightness As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudEffectStrength As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudBlurRadius As System.Windows.Forms.NumericUpDown

End Class
