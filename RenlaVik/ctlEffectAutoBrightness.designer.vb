<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectAutoBrightness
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
        Me.nudLowThreshold = New System.Windows.Forms.NumericUpDown()
        Me.nudHighThreshold = New System.Windows.Forms.NumericUpDown()
        CType(Me.nudLowThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudHighThreshold, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(116, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Low Threshold (0-255):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 78)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "High Threshold (0-255):"
        '
        'nudLowThreshold
        '
        Me.nudLowThreshold.Location = New System.Drawing.Point(150, 32)
        Me.nudLowThreshold.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudLowThreshold.Name = "nudLowThreshold"
        Me.nudLowThreshold.Size = New System.Drawing.Size(52, 20)
        Me.nudLowThreshold.TabIndex = 2
        Me.nudLowThreshold.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'nudHighThreshold
        '
        Me.nudHighThreshold.Location = New System.Drawing.Point(150, 76)
        Me.nudHighThreshold.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudHighThreshold.Name = "nudHighThreshold"
        Me.nudHighThreshold.Size = New System.Drawing.Size(52, 20)
        Me.nudHighThreshold.TabIndex = 3
        Me.nudHighThreshold.Value = New Decimal(New Integer() {200, 0, 0, 0})
        '
        'ctlEffectAutoBrightness
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudHighThreshold)
        Me.Controls.Add(Me.nudLowThreshold)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctlEffectAutoBrightness"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.nudLowThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudHighThreshold, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents nudLowThreshold As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudHighThreshold As System.Windows.Forms.NumericUpDown

End Class
