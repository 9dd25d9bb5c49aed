<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolStripMain = New System.Windows.Forms.ToolStrip()
        Me.ButtonDirectory = New System.Windows.Forms.ToolStripButton()
        Me.ButtonExit = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tlbSetICCProfile = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tlbReloadThumbnails = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.SmallThumbnailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MediumThumbnailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LargeThumbnailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowFilenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.DeleteCacheToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageBox1 = New ImageBox.ImageBox()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ButtonFit = New System.Windows.Forms.ToolStripButton()
        Me.ButtonNormal = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ButtonZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.ButtonZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ButtonPan = New System.Windows.Forms.ToolStripButton()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.CPrintPro1 = New CPrintPro.Composite_Print_Pro()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip()
        Me.ListButtonRefresh = New System.Windows.Forms.ToolStripButton()
        Me.ListButtonUpdate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnEditImage = New System.Windows.Forms.ToolStripButton()
        Me.ListButtonImageInformation = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ListButtonRemove = New System.Windows.Forms.ToolStripButton()
        Me.ListButtonClear = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmnuThumbs = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ThumbPanel1 = New ctrlThumbs.ThumbPanel()
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRename = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.dlgSaveThumb = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStripMain.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ImageBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.cmnuThumbs.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStripMain
        '
        Me.ToolStripMain.AutoSize = False
        Me.ToolStripMain.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ButtonDirectory, Me.ButtonExit, Me.ToolStripSeparator1, Me.tlbSetICCProfile, Me.ToolStripSeparator8, Me.ToolStripDropDownButton1})
        Me.ToolStripMain.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripMain.Name = "ToolStripMain"
        Me.ToolStripMain.Size = New System.Drawing.Size(942, 43)
        Me.ToolStripMain.TabIndex = 0
        Me.ToolStripMain.Text = "ToolStrip1"
        '
        'ButtonDirectory
        '
        Me.ButtonDirectory.Image = CType(resources.GetObject("ButtonDirectory.Image"), System.Drawing.Image)
        Me.ButtonDirectory.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonDirectory.Name = "ButtonDirectory"
        Me.ButtonDirectory.Size = New System.Drawing.Size(105, 40)
        Me.ButtonDirectory.Text = "Select Folder"
        '
        'ButtonExit
        '
        Me.ButtonExit.Image = CType(resources.GetObject("ButtonExit.Image"), System.Drawing.Image)
        Me.ButtonExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonExit.Name = "ButtonExit"
        Me.ButtonExit.Size = New System.Drawing.Size(61, 40)
        Me.ButtonExit.Text = "Exit"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 43)
        '
        'tlbSetICCProfile
        '
        Me.tlbSetICCProfile.Image = CType(resources.GetObject("tlbSetICCProfile.Image"), System.Drawing.Image)
        Me.tlbSetICCProfile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbSetICCProfile.Name = "tlbSetICCProfile"
        Me.tlbSetICCProfile.Size = New System.Drawing.Size(113, 40)
        Me.tlbSetICCProfile.Text = "Set ICC Profile"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 43)
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem, Me.ToolStripMenuItem1, Me.AboutToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(73, 40)
        Me.ToolStripDropDownButton1.Text = "Help"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(111, 6)
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripProgressBar1, Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 664)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(942, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(212, 16)
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 43)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer1.Size = New System.Drawing.Size(942, 621)
        Me.SplitContainer1.SplitterDistance = 339
        Me.SplitContainer1.TabIndex = 2
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainer2.Panel1.Controls.Add(Me.ToolStrip1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.ImageBox1)
        Me.SplitContainer2.Panel2.Controls.Add(Me.ToolStrip2)
        Me.SplitContainer2.Size = New System.Drawing.Size(339, 621)
        Me.SplitContainer2.SplitterDistance = 334
        Me.SplitContainer2.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ThumbPanel1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 25)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(335, 305)
        Me.Panel1.TabIndex = 2
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tlbReloadThumbnails, Me.ToolStripButton1, Me.ToolStripSeparator6, Me.ToolStripDropDownButton2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(335, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tlbReloadThumbnails
        '
        Me.tlbReloadThumbnails.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tlbReloadThumbnails.Image = CType(resources.GetObject("tlbReloadThumbnails.Image"), System.Drawing.Image)
        Me.tlbReloadThumbnails.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tlbReloadThumbnails.Name = "tlbReloadThumbnails"
        Me.tlbReloadThumbnails.Size = New System.Drawing.Size(100, 22)
        Me.tlbReloadThumbnails.Text = "Reload Thumbnails"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(103, 22)
        Me.ToolStripButton1.Text = "Refresh thumbnails"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SmallThumbnailsToolStripMenuItem, Me.MediumThumbnailsToolStripMenuItem, Me.LargeThumbnailsToolStripMenuItem, Me.ToolStripMenuItem2, Me.ShowFilenameToolStripMenuItem, Me.ToolStripMenuItem3, Me.DeleteCacheToolStripMenuItem})
        Me.ToolStripDropDownButton2.Image = CType(resources.GetObject("ToolStripDropDownButton2.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        Me.ToolStripDropDownButton2.Size = New System.Drawing.Size(57, 22)
        Me.ToolStripDropDownButton2.Text = "Options"
        '
        'SmallThumbnailsToolStripMenuItem
        '
        Me.SmallThumbnailsToolStripMenuItem.CheckOnClick = True
        Me.SmallThumbnailsToolStripMenuItem.Name = "SmallThumbnailsToolStripMenuItem"
        Me.SmallThumbnailsToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.SmallThumbnailsToolStripMenuItem.Text = "Small Thumbnails"
        '
        'MediumThumbnailsToolStripMenuItem
        '
        Me.MediumThumbnailsToolStripMenuItem.Checked = True
        Me.MediumThumbnailsToolStripMenuItem.CheckOnClick = True
        Me.MediumThumbnailsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MediumThumbnailsToolStripMenuItem.Name = "MediumThumbnailsToolStripMenuItem"
        Me.MediumThumbnailsToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.MediumThumbnailsToolStripMenuItem.Text = "Medium Thumbnails"
        '
        'LargeThumbnailsToolStripMenuItem
        '
        Me.LargeThumbnailsToolStripMenuItem.CheckOnClick = True
        Me.LargeThumbnailsToolStripMenuItem.Name = "LargeThumbnailsToolStripMenuItem"
        Me.LargeThumbnailsToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.LargeThumbnailsToolStripMenuItem.Text = "Large Thumbnails"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(174, 6)
        '
        'ShowFilenameToolStripMenuItem
        '
        Me.ShowFilenameToolStripMenuItem.Checked = True
        Me.ShowFilenameToolStripMenuItem.CheckOnClick = True
        Me.ShowFilenameToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowFilenameToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ShowFilenameToolStripMenuItem.Name = "ShowFilenameToolStripMenuItem"
        Me.ShowFilenameToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.ShowFilenameToolStripMenuItem.Text = "Show Filename"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(174, 6)
        '
        'DeleteCacheToolStripMenuItem
        '
        Me.DeleteCacheToolStripMenuItem.Name = "DeleteCacheToolStripMenuItem"
        Me.DeleteCacheToolStripMenuItem.Size = New System.Drawing.Size(177, 22)
        Me.DeleteCacheToolStripMenuItem.Text = "Delete Cache"
        '
        'ImageBox1
        '
        Me.ImageBox1.BackColor = System.Drawing.Color.White
        Me.ImageBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ImageBox1.CurrentSelection = CType(resources.GetObject("ImageBox1.CurrentSelection"), System.Drawing.RectangleF)
        Me.ImageBox1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImageBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ImageBox1.Image = Nothing
        Me.ImageBox1.ImageOffset = CType(resources.GetObject("ImageBox1.ImageOffset"), System.Drawing.PointF)
        Me.ImageBox1.ImagePosition = ImageBox.ImageBox.ImagePositionEnum.TopLeft
        Me.ImageBox1.Location = New System.Drawing.Point(0, 25)
        Me.ImageBox1.Mode = ImageBox.ImageBox.ImageBoxMode.Zoom
        Me.ImageBox1.Name = "ImageBox1"
        Me.ImageBox1.SelectionKeepRatio = False
        Me.ImageBox1.SelectionMode = ImageBox.ImageBox.SelectionModeEnum.Rectangle
        Me.ImageBox1.SelectionRatio = 1.333333!
        Me.ImageBox1.SelectionShape = ImageBox.ImageBox.SelectionShapeEnum.Rectangle
        Me.ImageBox1.Size = New System.Drawing.Size(335, 254)
        Me.ImageBox1.SizeMode = ImageBox.ImageBox.SizeModeEnum.Normal
        Me.ImageBox1.TabIndex = 1
        Me.ImageBox1.TabStop = False
        Me.ImageBox1.Zoom = 100.0!
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ButtonFit, Me.ButtonNormal, Me.ToolStripSeparator2, Me.ButtonZoomIn, Me.ButtonZoomOut, Me.ToolStripSeparator3, Me.ButtonPan})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(335, 25)
        Me.ToolStrip2.TabIndex = 0
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ButtonFit
        '
        Me.ButtonFit.Image = CType(resources.GetObject("ButtonFit.Image"), System.Drawing.Image)
        Me.ButtonFit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonFit.Name = "ButtonFit"
        Me.ButtonFit.Size = New System.Drawing.Size(63, 22)
        Me.ButtonFit.Text = "Best Fit"
        '
        'ButtonNormal
        '
        Me.ButtonNormal.Image = CType(resources.GetObject("ButtonNormal.Image"), System.Drawing.Image)
        Me.ButtonNormal.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonNormal.Name = "ButtonNormal"
        Me.ButtonNormal.Size = New System.Drawing.Size(60, 22)
        Me.ButtonNormal.Text = "Normal"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonZoomIn
        '
        Me.ButtonZoomIn.Image = CType(resources.GetObject("ButtonZoomIn.Image"), System.Drawing.Image)
        Me.ButtonZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonZoomIn.Name = "ButtonZoomIn"
        Me.ButtonZoomIn.Size = New System.Drawing.Size(66, 22)
        Me.ButtonZoomIn.Text = "Zoom In"
        '
        'ButtonZoomOut
        '
        Me.ButtonZoomOut.Image = CType(resources.GetObject("ButtonZoomOut.Image"), System.Drawing.Image)
        Me.ButtonZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonZoomOut.Name = "ButtonZoomOut"
        Me.ButtonZoomOut.Size = New System.Drawing.Size(74, 22)
        Me.ButtonZoomOut.Text = "Zoom Out"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ButtonPan
        '
        Me.ButtonPan.Image = CType(resources.GetObject("ButtonPan.Image"), System.Drawing.Image)
        Me.ButtonPan.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ButtonPan.Name = "ButtonPan"
        Me.ButtonPan.Size = New System.Drawing.Size(45, 22)
        Me.ButtonPan.Text = "Pan"
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.CPrintPro1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.ListBox1)
        Me.SplitContainer3.Panel2.Controls.Add(Me.ToolStrip3)
        Me.SplitContainer3.Size = New System.Drawing.Size(599, 621)
        Me.SplitContainer3.SplitterDistance = 484
        Me.SplitContainer3.TabIndex = 0
        '
        'CPrintPro1
        '
        Me.CPrintPro1.AutoScroll = True
        Me.CPrintPro1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CPrintPro1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CPrintPro1.Location = New System.Drawing.Point(0, 0)
        Me.CPrintPro1.Name = "CPrintPro1"
        Me.CPrintPro1.ShowProgressWindow = True
        Me.CPrintPro1.Size = New System.Drawing.Size(599, 484)
        Me.CPrintPro1.TabIndex = 0
        '
        'ListBox1
        '
        Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(0, 25)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(599, 108)
        Me.ListBox1.TabIndex = 1
        '
        'ToolStrip3
        '
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListButtonRefresh, Me.ListButtonUpdate, Me.ToolStripSeparator4, Me.btnEditImage, Me.ListButtonImageInformation, Me.ToolStripSeparator7, Me.ListButtonRemove, Me.ListButtonClear, Me.ToolStripSeparator5})
        Me.ToolStrip3.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(599, 25)
        Me.ToolStrip3.TabIndex = 0
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'ListButtonRefresh
        '
        Me.ListButtonRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ListButtonRefresh.Image = CType(resources.GetObject("ListButtonRefresh.Image"), System.Drawing.Image)
        Me.ListButtonRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListButtonRefresh.Name = "ListButtonRefresh"
        Me.ListButtonRefresh.Size = New System.Drawing.Size(112, 22)
        Me.ListButtonRefresh.Text = "Refresh Page Layout"
        '
        'ListButtonUpdate
        '
        Me.ListButtonUpdate.Checked = True
        Me.ListButtonUpdate.CheckOnClick = True
        Me.ListButtonUpdate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ListButtonUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ListButtonUpdate.Image = CType(resources.GetObject("ListButtonUpdate.Image"), System.Drawing.Image)
        Me.ListButtonUpdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListButtonUpdate.Name = "ListButtonUpdate"
        Me.ListButtonUpdate.Size = New System.Drawing.Size(84, 22)
        Me.ListButtonUpdate.Text = "Instant Update"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'btnEditImage
        '
        Me.btnEditImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnEditImage.Enabled = False
        Me.btnEditImage.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.btnEditImage.Image = CType(resources.GetObject("btnEditImage.Image"), System.Drawing.Image)
        Me.btnEditImage.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEditImage.Name = "btnEditImage"
        Me.btnEditImage.Size = New System.Drawing.Size(72, 22)
        Me.btnEditImage.Text = "Edit Image"
        '
        'ListButtonImageInformation
        '
        Me.ListButtonImageInformation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ListButtonImageInformation.Enabled = False
        Me.ListButtonImageInformation.Image = CType(resources.GetObject("ListButtonImageInformation.Image"), System.Drawing.Image)
        Me.ListButtonImageInformation.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListButtonImageInformation.Name = "ListButtonImageInformation"
        Me.ListButtonImageInformation.Size = New System.Drawing.Size(100, 22)
        Me.ListButtonImageInformation.Text = "Image Information"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ListButtonRemove
        '
        Me.ListButtonRemove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ListButtonRemove.Image = CType(resources.GetObject("ListButtonRemove.Image"), System.Drawing.Image)
        Me.ListButtonRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListButtonRemove.Name = "ListButtonRemove"
        Me.ListButtonRemove.Size = New System.Drawing.Size(131, 22)
        Me.ListButtonRemove.Text = "Remove item from queue"
        '
        'ListButtonClear
        '
        Me.ListButtonClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ListButtonClear.Image = CType(resources.GetObject("ListButtonClear.Image"), System.Drawing.Image)
        Me.ListButtonClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ListButtonClear.Name = "ListButtonClear"
        Me.ListButtonClear.Size = New System.Drawing.Size(71, 22)
        Me.ListButtonClear.Text = "Clear Queue"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'cmnuThumbs
        '
        Me.cmnuThumbs.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCopy, Me.mnuMove, Me.mnuRename, Me.mnuDelete})
        Me.cmnuThumbs.Name = "cmnuThumbs"
        Me.cmnuThumbs.Size = New System.Drawing.Size(125, 92)
        Me.cmnuThumbs.Text = "File"
        '
        'ThumbPanel1
        '
        Me.ThumbPanel1.BackColor = System.Drawing.Color.White
        Me.ThumbPanel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ThumbPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ThumbPanel1.LabelFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ThumbPanel1.LabelTextColor = System.Drawing.Color.Black
        Me.ThumbPanel1.LayoutMode = ctrlThumbs.ThumbPanel.LayoutModeEnum.None
        Me.ThumbPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ThumbPanel1.MaxThumbnailHeight = 50
        Me.ThumbPanel1.MaxThumbnailWidth = 50
        Me.ThumbPanel1.Name = "ThumbPanel1"
        Me.ThumbPanel1.PanelBackColor = System.Drawing.Color.White
        Me.ThumbPanel1.PanelBackGroundImage = Nothing
        Me.ThumbPanel1.PanelBorder = System.Windows.Forms.BorderStyle.None
        Me.ThumbPanel1.PanelCursor = System.Windows.Forms.Cursors.Default
        Me.ThumbPanel1.PopupMenu = Me.cmnuThumbs
        Me.ThumbPanel1.ShowLabels = True
        Me.ThumbPanel1.Size = New System.Drawing.Size(335, 305)
        Me.ThumbPanel1.TabIndex = 0
        Me.ThumbPanel1.ThumbBackColor = System.Drawing.Color.White
        Me.ThumbPanel1.ThumbSpaceHeight = 10
        Me.ThumbPanel1.ThumbSpaceWidth = 10
        Me.ThumbPanel1.ThumbsPerColumn = 0
        Me.ThumbPanel1.ThumbsPerRow = 0
        '
        'mnuCopy
        '
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Size = New System.Drawing.Size(124, 22)
        Me.mnuCopy.Text = "&Copy"
        '
        'mnuRename
        '
        Me.mnuRename.Name = "mnuRename"
        Me.mnuRename.Size = New System.Drawing.Size(124, 22)
        Me.mnuRename.Text = "&Rename"
        '
        'mnuMove
        '
        Me.mnuMove.Name = "mnuMove"
        Me.mnuMove.Size = New System.Drawing.Size(124, 22)
        Me.mnuMove.Text = "&Move"
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(124, 22)
        Me.mnuDelete.Text = "&Delete"
        '
        'dlgSaveThumb
        '
        Me.dlgSaveThumb.Filter = "All Files (*.*)|*.*"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(942, 686)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStripMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LS EZ-PicPrint"
        Me.ToolStripMain.ResumeLayout(False)
        Me.ToolStripMain.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        Me.SplitContainer2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ImageBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.Panel2.PerformLayout()
        Me.SplitContainer3.ResumeLayout(False)
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.cmnuThumbs.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripMain As System.Windows.Forms.ToolStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripProgressBar1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ButtonDirectory As System.Windows.Forms.ToolStripButton
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ButtonExit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents ListButtonRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ListButtonRemove As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonFit As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonNormal As System.Windows.Forms.ToolStripButton
    Friend WithEvents ButtonZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ButtonPan As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ListButtonClear As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ListButtonUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageBox1 As ImageBox.ImageBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ThumbPanel1 As ctrlThumbs.ThumbPanel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlbReloadThumbnails As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDropDownButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents SmallThumbnailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MediumThumbnailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LargeThumbnailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowFilenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeleteCacheToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ListButtonImageInformation As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CPrintPro1 As CPrintPro.Composite_Print_Pro
    Friend WithEvents btnEditImage As System.Windows.Forms.ToolStripButton
    Friend WithEvents tlbSetICCProfile As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmnuThumbs As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dlgSaveThumb As System.Windows.Forms.SaveFileDialog

End Class
