<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlEffectAdjustLevels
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
        Me.nudInMin = New System.Windows.Forms.NumericUpDown
        Me.nudInMax = New System.Windows.Forms.NumericUpDown
        Me.nudOutMin = New System.Windows.Forms.NumericUpDown
        Me.nudOutMax = New System.Windows.Forms.NumericUpDown
        Me.nudAdjust = New System.Windows.Forms.NumericUpDown
        CType(Me.nudInMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudInMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOutMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudOutMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudAdjust, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "In Min (0-255):"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 35)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "In Max (0-255):"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Out Min (0-255):"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(26, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Out Max (0-255):"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(26, 110)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(90, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Adjust (0.01-100):"
        '
        'nudInMin
        '
        Me.nudInMin.Location = New System.Drawing.Point(122, 8)
        Me.nudInMin.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudInMin.Name = "nudInMin"
        Me.nudInMin.Size = New System.Drawing.Size(54, 20)
        Me.nudInMin.TabIndex = 5
        '
        'nudInMax
        '
        Me.nudInMax.Location = New System.Drawing.Point(122, 33)
        Me.nudInMax.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudInMax.Name = "nudInMax"
        Me.nudInMax.Size = New System.Drawing.Size(54, 20)
        Me.nudInMax.TabIndex = 6
        Me.nudInMax.Value = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'nudOutMin
        '
        Me.nudOutMin.Location = New System.Drawing.Point(122, 58)
        Me.nudOutMin.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudOutMin.Name = "nudOutMin"
        Me.nudOutMin.Size = New System.Drawing.Size(54, 20)
        Me.nudOutMin.TabIndex = 7
        '
        'nudOutMax
        '
        Me.nudOutMax.Location = New System.Drawing.Point(122, 83)
        Me.nudOutMax.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudOutMax.Name = "nudOutMax"
        Me.nudOutMax.Size = New System.Drawing.Size(54, 20)
        Me.nudOutMax.TabIndex = 8
        Me.nudOutMax.Value = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'nudAdjust
        '
        Me.nudAdjust.DecimalPlaces = 2
        Me.nudAdjust.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.nudAdjust.Location = New System.Drawing.Point(122, 108)
        Me.nudAdjust.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.nudAdjust.Name = "nudAdjust"
        Me.nudAdjust.Size = New System.Drawing.Size(54, 20)
        Me.nudAdjust.TabIndex = 9
        Me.nudAdjust.Value = New Decimal(New Integer() {5, 0, 0, 65536})
        '
        'ctlEffectAdjustLevels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.nudAdjust)
        Me.Controls.Add(Me.nudOutMax)
        Me.Controls.Add(Me.nudOutMin)
        Me.Controls.Add(Me.nudInMax)
        Me.Controls.Add(Me.nudInMin)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ctlEffectAdjustLevels"
        Me.Size = New System.Drawing.Size(300, 135)
        CType(Me.nudInMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudInMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOutMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudOutMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudAdjust, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents nudInMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudInMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudOutMin As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudOutMax As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudAdjust As System.Windows.Forms.NumericUpDown

End Class
