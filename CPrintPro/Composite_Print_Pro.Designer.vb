<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Composite_Print_Pro
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'Save settings
        SaveState(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\print.xml")

        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()

        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents cpTool As System.Windows.Forms.ToolStrip
    Friend WithEvents tlbZoom As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tlbLayout As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mnuZoom25 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZoom50 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZoom100 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZoom150 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZoom200 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZoom300 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlbClose As System.Windows.Forms.ToolStripButton

    Friend WithEvents dlgFont As System.Windows.Forms.FontDialog

    Friend WithEvents tlbPrint As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tlbPrintToFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlbCheckLBL As System.Windows.Forms.ToolStripButton
    Friend WithEvents dlgPrint As System.Windows.Forms.PrintDialog
    Friend WithEvents docPrint As System.Drawing.Printing.PrintDocument
    Friend WithEvents tlbPrintToPrinter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tlbPageSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlgPageSetup As System.Windows.Forms.PageSetupDialog
    Friend WithEvents tlbViewMode As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tlbBestFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlbCropFit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tlbAutoRotateMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlbUnit As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents tlbCM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tlbInch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents mnuResizeMode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tlbFont As System.Windows.Forms.ToolStripButton
    Friend WithEvents NearestNeighborToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LanczosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BicubicToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BilinearToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TriangleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MitchellToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BellToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BSplineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GaussianToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HammingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Cubic1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Cubic2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AreaAverageReductionOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AreaAverageFastReductionOnlyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SincToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HermiteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HanningToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CatromToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Composite_Print_Pro))
        Me.cpTool = New System.Windows.Forms.ToolStrip()
        Me.tlbPrint = New System.Windows.Forms.ToolStripSplitButton()
        Me.tlbPrintToFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbPrintToPrinter = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tlbPageSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbZoom = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuZoom25 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZoom50 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZoom100 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZoom150 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZoom200 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuZoom300 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbLayout = New System.Windows.Forms.ToolStripSplitButton()
        Me.tlbUnit = New System.Windows.Forms.ToolStripSplitButton()
        Me.tlbCM = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbInch = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbViewMode = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuResizeMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.NearestNeighborToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MitchellToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LanczosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BicubicToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BilinearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TriangleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BellToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BSplineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GaussianToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HammingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Cubic1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Cubic2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AreaAverageReductionOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AreaAverageFastReductionOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SincToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HermiteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HanningToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CatromToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tlbBestFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbCropFit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tlbAutoRotateMode = New System.Windows.Forms.ToolStripMenuItem()
        Me.tlbFont = New System.Windows.Forms.ToolStripButton()
        Me.tlbCheckLBL = New System.Windows.Forms.ToolStripButton()
        Me.tlbClose = New System.Windows.Forms.ToolStripButton()
        Me.dlgFont = New System.Windows.Forms.FontDialog()
        Me.dlgPrint = New System.Windows.Forms.PrintDialog()
        Me.docPrint = New System.Drawing.Printing.PrintDocument()
        Me.dlgPageSetup = New System.Windows.Forms.PageSetupDialog()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.cpTool.SuspendLayout()
        Me.SuspendLayout()
        '
        'cpTool
        '
        Me.cpTool.Enabled = False
        Me.cpTool.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlbPrint, Me.tlbZoom, Me.tlbLayout, Me.tlbUnit, Me.tlbViewMode, Me.tlbFont, Me.tlbCheckLBL, Me.tlbClose})
        Me.cpTool.Location = New System.Drawing.Point(0, 0)
        Me.cpTool.Name = "cpTool"
        Me.cpTool.Size = New System.Drawing.Size(669, 25)
        Me.cpTool.TabIndex = 5
        Me.cpTool.Text = "ToolStrip1"
        '
        'tlbPrint
        '
        Me.tlbPrint.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlbPrintToFile, Me.tlbPrintToPrinter, Me.ToolStripSeparator1, Me.tlbPageSettings})
        Me.tlbPrint.Image = CType(resources.GetObject("tlbPrint.Image"), System.Drawing.Image)
        Me.tlbPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbPrint.Name = "tlbPrint"
        Me.tlbPrint.Size = New System.Drawing.Size(61, 22)
        Me.tlbPrint.Text = "Print"
        '
        'tlbPrintToFile
        '
        Me.tlbPrintToFile.Name = "tlbPrintToFile"
        Me.tlbPrintToFile.Size = New System.Drawing.Size(152, 22)
        Me.tlbPrintToFile.Text = "To File"
        '
        'tlbPrintToPrinter
        '
        Me.tlbPrintToPrinter.Name = "tlbPrintToPrinter"
        Me.tlbPrintToPrinter.Size = New System.Drawing.Size(152, 22)
        Me.tlbPrintToPrinter.Text = "To Printer"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(149, 6)
        '
        'tlbPageSettings
        '
        Me.tlbPageSettings.Name = "tlbPageSettings"
        Me.tlbPageSettings.Size = New System.Drawing.Size(152, 22)
        Me.tlbPageSettings.Text = "Page Settings"
        '
        'tlbZoom
        '
        Me.tlbZoom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuZoom25, Me.mnuZoom50, Me.mnuZoom100, Me.mnuZoom150, Me.mnuZoom200, Me.mnuZoom300})
        Me.tlbZoom.Image = CType(resources.GetObject("tlbZoom.Image"), System.Drawing.Image)
        Me.tlbZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbZoom.Name = "tlbZoom"
        Me.tlbZoom.Size = New System.Drawing.Size(65, 22)
        Me.tlbZoom.Text = "Zoom"
        '
        'mnuZoom25
        '
        Me.mnuZoom25.Name = "mnuZoom25"
        Me.mnuZoom25.Size = New System.Drawing.Size(152, 22)
        Me.mnuZoom25.Text = "25%"
        '
        'mnuZoom50
        '
        Me.mnuZoom50.Name = "mnuZoom50"
        Me.mnuZoom50.Size = New System.Drawing.Size(152, 22)
        Me.mnuZoom50.Text = "50%"
        '
        'mnuZoom100
        '
        Me.mnuZoom100.Checked = True
        Me.mnuZoom100.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuZoom100.Name = "mnuZoom100"
        Me.mnuZoom100.Size = New System.Drawing.Size(152, 22)
        Me.mnuZoom100.Text = "100%"
        '
        'mnuZoom150
        '
        Me.mnuZoom150.Name = "mnuZoom150"
        Me.mnuZoom150.Size = New System.Drawing.Size(152, 22)
        Me.mnuZoom150.Text = "150%"
        '
        'mnuZoom200
        '
        Me.mnuZoom200.Name = "mnuZoom200"
        Me.mnuZoom200.Size = New System.Drawing.Size(152, 22)
        Me.mnuZoom200.Text = "200%"
        '
        'mnuZoom300
        '
        Me.mnuZoom300.Name = "mnuZoom300"
        Me.mnuZoom300.Size = New System.Drawing.Size(152, 22)
        Me.mnuZoom300.Text = "300%"
        '
        'tlbLayout
        '
        Me.tlbLayout.Image = CType(resources.GetObject("tlbLayout.Image"), System.Drawing.Image)
        Me.tlbLayout.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbLayout.Name = "tlbLayout"
        Me.tlbLayout.Size = New System.Drawing.Size(72, 22)
        Me.tlbLayout.Text = "Layout"
        '
        'tlbUnit
        '
        Me.tlbUnit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlbCM, Me.tlbInch})
        Me.tlbUnit.Image = CType(resources.GetObject("tlbUnit.Image"), System.Drawing.Image)
        Me.tlbUnit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbUnit.Name = "tlbUnit"
        Me.tlbUnit.Size = New System.Drawing.Size(63, 22)
        Me.tlbUnit.Text = "Units"
        '
        'tlbCM
        '
        Me.tlbCM.Name = "tlbCM"
        Me.tlbCM.Size = New System.Drawing.Size(152, 22)
        Me.tlbCM.Text = "Cm"
        '
        'tlbInch
        '
        Me.tlbInch.Checked = True
        Me.tlbInch.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlbInch.Name = "tlbInch"
        Me.tlbInch.Size = New System.Drawing.Size(152, 22)
        Me.tlbInch.Text = "Inch"
        '
        'tlbViewMode
        '
        Me.tlbViewMode.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuResizeMode, Me.ToolStripSeparator3, Me.tlbBestFit, Me.tlbCropFit, Me.ToolStripSeparator2, Me.tlbAutoRotateMode})
        Me.tlbViewMode.Image = CType(resources.GetObject("tlbViewMode.Image"), System.Drawing.Image)
        Me.tlbViewMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbViewMode.Name = "tlbViewMode"
        Me.tlbViewMode.Size = New System.Drawing.Size(109, 22)
        Me.tlbViewMode.Text = "Image Options"
        '
        'mnuResizeMode
        '
        Me.mnuResizeMode.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NearestNeighborToolStripMenuItem, Me.MitchellToolStripMenuItem, Me.LanczosToolStripMenuItem, Me.BicubicToolStripMenuItem, Me.BilinearToolStripMenuItem, Me.BoxToolStripMenuItem, Me.TriangleToolStripMenuItem, Me.BellToolStripMenuItem, Me.BSplineToolStripMenuItem, Me.GaussianToolStripMenuItem, Me.HammingToolStripMenuItem, Me.Cubic1ToolStripMenuItem, Me.Cubic2ToolStripMenuItem, Me.AreaAverageReductionOnlyToolStripMenuItem, Me.AreaAverageFastReductionOnlyToolStripMenuItem, Me.SincToolStripMenuItem, Me.HermiteToolStripMenuItem, Me.HanningToolStripMenuItem, Me.CatromToolStripMenuItem})
        Me.mnuResizeMode.Name = "mnuResizeMode"
        Me.mnuResizeMode.Size = New System.Drawing.Size(152, 22)
        Me.mnuResizeMode.Text = "Resize Mode"
        '
        'NearestNeighborToolStripMenuItem
        '
        Me.NearestNeighborToolStripMenuItem.Name = "NearestNeighborToolStripMenuItem"
        Me.NearestNeighborToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.NearestNeighborToolStripMenuItem.Text = "Nearest Neighbor"
        '
        'MitchellToolStripMenuItem
        '
        Me.MitchellToolStripMenuItem.Checked = True
        Me.MitchellToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MitchellToolStripMenuItem.Name = "MitchellToolStripMenuItem"
        Me.MitchellToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.MitchellToolStripMenuItem.Text = "Mitchell"
        '
        'LanczosToolStripMenuItem
        '
        Me.LanczosToolStripMenuItem.Name = "LanczosToolStripMenuItem"
        Me.LanczosToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.LanczosToolStripMenuItem.Text = "Lanczos3"
        '
        'BicubicToolStripMenuItem
        '
        Me.BicubicToolStripMenuItem.Name = "BicubicToolStripMenuItem"
        Me.BicubicToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.BicubicToolStripMenuItem.Text = "Bicubic"
        '
        'BilinearToolStripMenuItem
        '
        Me.BilinearToolStripMenuItem.Name = "BilinearToolStripMenuItem"
        Me.BilinearToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.BilinearToolStripMenuItem.Text = "Bilinear"
        '
        'BoxToolStripMenuItem
        '
        Me.BoxToolStripMenuItem.Name = "BoxToolStripMenuItem"
        Me.BoxToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.BoxToolStripMenuItem.Text = "Box"
        '
        'TriangleToolStripMenuItem
        '
        Me.TriangleToolStripMenuItem.Name = "TriangleToolStripMenuItem"
        Me.TriangleToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.TriangleToolStripMenuItem.Text = "Triangle"
        '
        'BellToolStripMenuItem
        '
        Me.BellToolStripMenuItem.Name = "BellToolStripMenuItem"
        Me.BellToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.BellToolStripMenuItem.Text = "Bell"
        '
        'BSplineToolStripMenuItem
        '
        Me.BSplineToolStripMenuItem.Name = "BSplineToolStripMenuItem"
        Me.BSplineToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.BSplineToolStripMenuItem.Text = "B-Spline"
        '
        'GaussianToolStripMenuItem
        '
        Me.GaussianToolStripMenuItem.Name = "GaussianToolStripMenuItem"
        Me.GaussianToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.GaussianToolStripMenuItem.Text = "Gaussian"
        '
        'HammingToolStripMenuItem
        '
        Me.HammingToolStripMenuItem.Name = "HammingToolStripMenuItem"
        Me.HammingToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.HammingToolStripMenuItem.Text = "Hamming"
        '
        'Cubic1ToolStripMenuItem
        '
        Me.Cubic1ToolStripMenuItem.Name = "Cubic1ToolStripMenuItem"
        Me.Cubic1ToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.Cubic1ToolStripMenuItem.Text = "Cubic1"
        '
        'Cubic2ToolStripMenuItem
        '
        Me.Cubic2ToolStripMenuItem.Name = "Cubic2ToolStripMenuItem"
        Me.Cubic2ToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.Cubic2ToolStripMenuItem.Text = "Cubic2"
        '
        'AreaAverageReductionOnlyToolStripMenuItem
        '
        Me.AreaAverageReductionOnlyToolStripMenuItem.Name = "AreaAverageReductionOnlyToolStripMenuItem"
        Me.AreaAverageReductionOnlyToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.AreaAverageReductionOnlyToolStripMenuItem.Text = "Area average reduction only"
        Me.AreaAverageReductionOnlyToolStripMenuItem.Visible = False
        '
        'AreaAverageFastReductionOnlyToolStripMenuItem
        '
        Me.AreaAverageFastReductionOnlyToolStripMenuItem.Name = "AreaAverageFastReductionOnlyToolStripMenuItem"
        Me.AreaAverageFastReductionOnlyToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.AreaAverageFastReductionOnlyToolStripMenuItem.Text = "Area average (fast) reduction only"
        Me.AreaAverageFastReductionOnlyToolStripMenuItem.Visible = False
        '
        'SincToolStripMenuItem
        '
        Me.SincToolStripMenuItem.Name = "SincToolStripMenuItem"
        Me.SincToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.SincToolStripMenuItem.Text = "Sinc"
        '
        'HermiteToolStripMenuItem
        '
        Me.HermiteToolStripMenuItem.Name = "HermiteToolStripMenuItem"
        Me.HermiteToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.HermiteToolStripMenuItem.Text = "Hermite"
        '
        'HanningToolStripMenuItem
        '
        Me.HanningToolStripMenuItem.Name = "HanningToolStripMenuItem"
        Me.HanningToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.HanningToolStripMenuItem.Text = "Hanning"
        '
        'CatromToolStripMenuItem
        '
        Me.CatromToolStripMenuItem.Name = "CatromToolStripMenuItem"
        Me.CatromToolStripMenuItem.Size = New System.Drawing.Size(252, 22)
        Me.CatromToolStripMenuItem.Text = "Catrom"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(149, 6)
        '
        'tlbBestFit
        '
        Me.tlbBestFit.Checked = True
        Me.tlbBestFit.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tlbBestFit.Name = "tlbBestFit"
        Me.tlbBestFit.Size = New System.Drawing.Size(152, 22)
        Me.tlbBestFit.Text = "Best Fit"
        '
        'tlbCropFit
        '
        Me.tlbCropFit.Name = "tlbCropFit"
        Me.tlbCropFit.Size = New System.Drawing.Size(152, 22)
        Me.tlbCropFit.Text = "Crop Fit"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(149, 6)
        '
        'tlbAutoRotateMode
        '
        Me.tlbAutoRotateMode.CheckOnClick = True
        Me.tlbAutoRotateMode.Name = "tlbAutoRotateMode"
        Me.tlbAutoRotateMode.Size = New System.Drawing.Size(152, 22)
        Me.tlbAutoRotateMode.Text = "Auto Rotate"
        '
        'tlbFont
        '
        Me.tlbFont.Image = CType(resources.GetObject("tlbFont.Image"), System.Drawing.Image)
        Me.tlbFont.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbFont.Name = "tlbFont"
        Me.tlbFont.Size = New System.Drawing.Size(49, 22)
        Me.tlbFont.Text = "Font"
        '
        'tlbCheckLBL
        '
        Me.tlbCheckLBL.CheckOnClick = True
        Me.tlbCheckLBL.Image = CType(resources.GetObject("tlbCheckLBL.Image"), System.Drawing.Image)
        Me.tlbCheckLBL.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbCheckLBL.Name = "tlbCheckLBL"
        Me.tlbCheckLBL.Size = New System.Drawing.Size(82, 22)
        Me.tlbCheckLBL.Text = "View Labels"
        '
        'tlbClose
        '
        Me.tlbClose.Enabled = False
        Me.tlbClose.Image = CType(resources.GetObject("tlbClose.Image"), System.Drawing.Image)
        Me.tlbClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbClose.Name = "tlbClose"
        Me.tlbClose.Size = New System.Drawing.Size(53, 22)
        Me.tlbClose.Text = "Close"
        Me.tlbClose.Visible = False
        '
        'dlgPrint
        '
        Me.dlgPrint.AllowPrintToFile = False
        Me.dlgPrint.Document = Me.docPrint
        Me.dlgPrint.UseEXDialog = True
        '
        'dlgPageSetup
        '
        Me.dlgPageSetup.Document = Me.docPrint
        '
        'pnlMain
        '
        Me.pnlMain.AutoScroll = True
        Me.pnlMain.BackColor = System.Drawing.Color.DarkGray
        Me.pnlMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 25)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(669, 571)
        Me.pnlMain.TabIndex = 7
        '
        'Composite_Print_Pro
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.cpTool)
        Me.Name = "Composite_Print_Pro"
        Me.Size = New System.Drawing.Size(669, 596)
        Me.cpTool.ResumeLayout(False)
        Me.cpTool.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
