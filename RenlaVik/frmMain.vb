' Drives the main window of a picture-printing tool: a thumbnail panel for the current folder, a
' preview box, a queue of file paths in ListBox1 and a print-layout panel (CPrintPro1) built from
' that queue. Control runs from a thumbnail click or double-click into the preview, and a
' double-click also appends the path to the queue. Every queue change can rebuild the print panel
' through ListButtonRefresh_Click when ListButtonUpdate is checked. File operations from the
' thumbnail context menu reload the folder and then prune the queue and preview through
' RemoveImageFromGallery or RenameImage, so all three views keep pointing at existing paths.
' Folder, thumbnail size, label and ICC profile choices are persisted through the settings
' routines.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Design
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.IO
Imports System
Imports System.Windows.Forms
Imports ImgSourceLib
Imports System.Collections.Generic
Imports ctrlThumbs
Public Class frmMain


    ''' <summary>
    ''' Option Strict Off lets Tag and ListBox items, typed Object, be passed straight to Path and
    ''' file APIs as strings throughout this form.
    ''' </summary>
    Private src As Image
    Private dest As Image
    ''' <summary>
    ''' Set to the last double-clicked thumbnail path.
    ''' </summary>
    Private sFilesName As String
    Private sPath As String
    ''' <summary>
    ''' Shared decoder instance; it is also handed to mThumbs, frmEdit and frmImageInformation, and
    ''' its DefaultProfile is set from the saved ICC profile.
    ''' </summary>
    Private imageSource As New ImgSource
    Private imageEffects As New ImgEffects

    Private WithEvents pnlCPrint As CPrintPro.Composite_Print_Pro

    ''' <summary>
    ''' ListButtonRefresh_Click declares a local list with this same name and passes that list to
    ''' CPrintPro1, so this field is not the one that gets filled.
    ''' </summary>
    Private ImgList As New List(Of Image)
    ''' <summary>
    ''' Print labels (file names only), cleared and rebuilt in step with the queue on each refresh.
    ''' </summary>
    Private lblList As New List(Of String)
    ''' <summary>
    ''' Full path of the image currently shown in ImageBox1, or Nothing after it is removed; rename
    ''' and delete compare against it case-insensitively to keep the preview consistent.
    ''' </summary>
    Private strImagePreview As String = Nothing
    Private WithEvents mThumbs As Thumbs
    Private masterLock As NETLock.Master

    'Zoom Moments
    Private ZoomMoments As Integer() = {6, 12, 25, 50, 75, 100, 200, 300, 400, 800, 1600}

    ''' <summary>
    ''' Builds the product code with Dec, gives it to the NETLock master with name and version, and
    ''' asks for the registration status; any status other than the exact string "Registered" opens
    ''' frmStatus modally, and form loading resumes only after that dialog closes.
    ''' </summary>
    Public Sub Trialware()
        Dim str As String = "386.391.2CB.21B.210.226.23C.294.386.391.2CB.339.457.533.3B2.42B.4A4.507.457.2AA.294.34F.4C5.44C.507.4A4.507.4F1.2AA.268.512.4C5.44C.30D.2CB.386.205.478.528.4DB.3BD.226.344.457.370.44C.436.3BD.42B.3D3.30D.512.478.39C.323.53E.499.46D.2D6.34F.344.268.247.3DE.4FC.1D9.3B2.365.507.2D6.462.391.4DB.499.37B.268.3DE.3A7.436.4BA.391.252.205.273.3D3.478.4F1.436.273.23C.231.499.252.42B.35A.462.2F7.3A7.4BA.512.386.4E6.231.2EC.4FC.32E.42B.391.42B.48E.34F.247.44C.4D0.46D.4E6.4A4.533.4A4.344.483.34F.344.3A7.32E.4A4.4BA.48E.39C.1D9.226.318.4DB.533.34F.25D.3D3.34F.30D.528.48E.441.4DB.4E6.32E.205.210.2D6.25D.507.2EC.441.4D0.436.2CB.247.4C5.273.318.34F.53E.268.4D0.39C.210.436.436.35A.2EC.30D.302.3C8.344.44C.512.4A4.4BA.528.483.462.42B.231.3DE.4C5.4F1.205.231.302.32E.318.512.344.46D.3A7.231.457.4D0.231.302.499.29F.294.205.34F.4C5.44C.507.4A4.507.4F1.2AA.294.2F7.528.4D0.4C5.4BA.457.4BA.4FC.2AA.2CB.37B.2CB.2D6.294.205.2F7.528.4D0.4C5.4BA.457.4BA.4FC.2AA.294.205.386.391.2CB.339.457.533.3B2.42B.4A4.507.457.2AA"
        str = Dec(str)
        masterLock = New NETLock.Master()
        masterLock.SoftwareName = "Ez-PicPrint"
        masterLock.SoftwareVersion = "3.2"
        masterLock.SoftwareCode = str
        masterLock.GetRegistrationStatus()
        If masterLock.strRegStatus <> "Registered" Then
            Dim f As frmStatus = New frmStatus(masterLock)
            f.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Splits the input on ".", parses each piece as a hexadecimal number, divides it by 11 and
    ''' appends the character with that code; with Option Strict Off the division yields a Double
    ''' that Chr converts implicitly. An empty piece or a non-hex piece makes CInt throw.
    ''' </summary>
    Public Function Dec(ByRef strdata As String) As String
        Dim i As Integer
        Dim s As String
        Dim sData() As String = Nothing
        sData = Split(strdata, ".")
        For i = LBound(sData) To UBound(sData)
            s = s & Chr(CInt("&h" & sData(i)) / 11)
        Next
        Dec = s
    End Function

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs the registration check first, so its dialog appears before any thumbnails load.
        Call Trialware()

        CPrintPro1.Register("YOUR-LICENSE-KEY")
        ImageBox.ImageBox.Register("YOUR-LICENSE-KEY")

        mThumbs = New Thumbs(ThumbPanel1)
        mThumbs.imgSource = imageSource
        mThumbs.ProgressMode = Thumbs.ProgressModeEnum.BasedOnFilesSizes

        ' Thumbnail settings must be loaded before the panel is configured, because
        ' ThumbnailHeight, ThumbnailWidth, ThumbSpace and ThumbLabel come from them; the same
        ' ThumbSpace is used for both spacings.
        LoadThumbSettings()
        With ThumbPanel1
            .BeginUpdate()
            .MaxThumbnailHeight = ThumbnailHeight
            .MaxThumbnailWidth = ThumbnailWidth
            .ThumbSpaceWidth = ThumbSpace
            .ThumbSpaceHeight = ThumbSpace
            .ShowLabels = ThumbLabel
            ' Keeps the current label font family and only forces 8 points.
            .LabelFont = New Font(.LabelFont.FontFamily, 8)
            .LayoutMode = ctrlThumbs.ThumbPanel.LayoutModeEnum.None
            .EndUpdate()
        End With

        ImageBox1.ImagePosition = ImageBox.ImageBox.ImagePositionEnum.Zoom
        ImageBox1.SizeMode = ImageBox.ImageBox.SizeModeEnum.Fit

        ' LoadSettings supplies DefPath and DefProfile, which are both used below, so it has to
        ' run before them.
        LoadSettings()

        SmallThumbnailsToolStripMenuItem.Checked = SmallThumbnails
        MediumThumbnailsToolStripMenuItem.Checked = MediumThumbnails
        LargeThumbnailsToolStripMenuItem.Checked = LargeThumbnails
        ShowFilenameToolStripMenuItem.Checked = ThumbLabel

        ' Shows the form before the folder scan so the window and its progress bar are visible
        ' while LoadThumbs runs.
        Me.Show()

        ToolStripStatusLabel1.Text = DefPath
        imageSource.DefaultProfile = DefProfile
        LoadThumbs(DefPath)
        ToolStripProgressBar1.Value = 0
    End Sub


    ''' <summary>
    ''' Thumbs reports progress weighted by file size (BasedOnFilesSizes); the value is written
    ''' straight to the bar, so it has to stay within the bar's range.
    ''' </summary>
    Private Sub mThumbs_Progress(ByVal Progressed As Integer) Handles mThumbs.Progress
        ToolStripProgressBar1.Value = Progressed
    End Sub
    ''' <summary>
    ''' Wraps the blocking folder scan with a wait cursor; the callers reset the progress bar to 0
    ''' afterwards.
    ''' </summary>
    Private Sub LoadThumbs(ByVal Folder As String)
        ToolStripProgressBar1.Value = 0
        Cursor = Cursors.WaitCursor
        mThumbs.LoadThumbs(Folder)
        Cursor = Cursors.Default
    End Sub
    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        ThumbPanel1.Refresh()
    End Sub


    ''' <summary>
    ''' Left double-click: loads the file through Thumbs, previews it, records it as the previewed
    ''' and last-chosen path, appends it to the print queue and selects it. Duplicates are not
    ''' checked, so the same path can be queued twice.
    ''' </summary>
    Private Sub ThumbPanel1_Thumbnail_DoubleClicked(ByRef ctrlControl As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ThumbPanel1.Thumbnail_DoubleClicked
        If e.Button = MouseButtons.Left Then
            Dim img As Image = Nothing
            ImageBox1.ImagePosition = ImageBox.ImageBox.ImagePositionEnum.Zoom
            ImageBox1.SizeMode = ImageBox.ImageBox.SizeModeEnum.Fit
            Try
                Dim bmp As Image = mThumbs.LoadImage(ctrlControl.Tag)
                strImagePreview = ctrlControl.Tag
                ' The bitmap is disposed right after being assigned to ImageBox1.
                ImageBox1.Image = bmp
                bmp.Dispose()
                sFilesName = ctrlControl.Tag
                ListBox1.Items.Add(CStr(ctrlControl.Tag))
                ListBox1.SetSelected(ListBox1.Items.Count - 1, True)
                ' Auto-update mode rebuilds the print panel from the whole queue on every
                ' addition.
                If ListButtonUpdate.Checked = True Then ListButtonRefresh_Click(Nothing, Nothing)

            Catch ex As Exception
                Cursor = Cursors.Default
                MessageBox.Show("Error Loading Image!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Left single-click previews without queuing. The extension picks the loader: the six listed
    ''' formats go through GDI+ Bitmap.FromFile and are disposed after assignment, and any other
    ''' extension, including none, goes through imageSource.ReadImage and is released with
    ''' DeleteImage.
    ''' </summary>
    Private Sub ThumbPanel1_Thumbnail_SingleClicked(ByRef ctrlControl As System.Windows.Forms.Control, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ThumbPanel1.Thumbnail_SingleClicked
        If e.Button = MouseButtons.Left Then

            Dim img As Image = Nothing
            Cursor = Cursors.WaitCursor
            Try
                Select Case Path.GetExtension(ctrlControl.Tag).ToUpper()
                    Case ".GIF", ".TIF", ".JPG", ".JPEG", ".PNG", ".BMP"
                        img = Bitmap.FromFile(ctrlControl.Tag)
                        strImagePreview = ctrlControl.Tag
                        ImageBox1.Image = img

                        Try
                            img.Dispose()
                        Catch

                        End Try

                        ToolStripStatusLabel1.Text = System.IO.Path.GetFileName(ctrlControl.Tag)

                    Case Else
                        img = imageSource.ReadImage(ctrlControl.Tag)
                        strImagePreview = ctrlControl.Tag
                        ImageBox1.Image = img
                        ToolStripStatusLabel1.Text = System.IO.Path.GetFileName(ctrlControl.Tag)
                        imageSource.DeleteImage(img)

                End Select
                Cursor = Cursors.Default
            Catch ex As Exception
                Cursor = Cursors.Default
                ' Every exception, including a missing file, is reported as an unsupported format.
                MessageBox.Show("File format not supported!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Exit Sub
            End Try
        End If
    End Sub
#Region "UPDATED FUNCTIONS FOR THUMBPANEL 4 CONTEXT MENUS"


    ''' <summary>
    ''' Copies the right-clicked thumbnail's file. Picking the same path (case-insensitive) does
    ''' nothing. An existing target is overwritten, and the folder is reloaded only when the copy
    ''' lands in the source's own folder, where a new thumbnail would appear.
    ''' </summary>
    Private Sub mnuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        Dim strFileName As String
        With Me.ThumbPanel1.PopupMenuParent
            strFileName = CType(.Tag, String)
            dlgSaveThumb.FileName = Path.GetFileName(strFileName)
            dlgSaveThumb.DefaultExt = Path.GetExtension(strFileName)
            dlgSaveThumb.Title = "Copy File"
            If dlgSaveThumb.ShowDialog(Me) = DialogResult.OK Then
                Try
                    Dim strNewFileName As String = dlgSaveThumb.FileName
                    If String.Compare(strFileName, strNewFileName, True) = 0 Then Exit Sub
                    If String.Compare(System.IO.Path.GetDirectoryName(strFileName), System.IO.Path.GetDirectoryName(strNewFileName), True) = 0 Then

                        File.Copy(strFileName, strNewFileName, True)
                        tlbReloadThumbnails_Click(Nothing, Nothing)
                    Else
                        File.Copy(strFileName, strNewFileName, True)
                    End If
                Catch
                    MessageBox.Show(Me, "The file couldn't be copied", "Copy File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Moves the file. An existing target is deleted first because File.Move does not overwrite.
    ''' The folder is then reloaded and the old path is removed from the preview and queue.
    ''' </summary>
    Private Sub mnuMove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMove.Click
        Dim strFileName As String
        With Me.ThumbPanel1.PopupMenuParent
            strFileName = CType(.Tag, String)
            dlgSaveThumb.FileName = Path.GetFileName(strFileName)
            dlgSaveThumb.Title = "Move File"
            If dlgSaveThumb.ShowDialog(Me) = DialogResult.OK Then
                Try
                    Dim strNewFileName As String = dlgSaveThumb.FileName
                    If String.Compare(strFileName, strNewFileName, True) = 0 Then Exit Sub
                    If File.Exists(strNewFileName) Then File.Delete(strNewFileName)
                    File.Move(strFileName, strNewFileName)

                    tlbReloadThumbnails_Click(Nothing, Nothing)
                    RemoveImageFromGallery(strFileName)

                Catch ex As Exception
                    MessageBox.Show(Me, "The file couldn't be moved", "Move File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Renames inside the same folder: the file is moved first, and only on success are the
    ''' thumbnail, preview and queue entries repointed by RenameImage.
    ''' </summary>
    Private Sub mnuRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRename.Click
        Dim strFileName As String
        Dim ctrlThumbnail As Control = Me.ThumbPanel1.PopupMenuParent
        With ctrlThumbnail
            Dim frmRenameFile As New frmRenameFile
            strFileName = CType(.Tag, String)
            frmRenameFile.txtFileName.Text = Path.GetFileName(strFileName)
            If frmRenameFile.ShowDialog(Me) = DialogResult.OK Then
                Try
                    File.Move(strFileName, Path.Combine(Path.GetDirectoryName(strFileName), frmRenameFile.txtFileName.Text))
                    RenameImage(ctrlThumbnail, strFileName, frmRenameFile.txtFileName.Text)

                Catch ex As Exception
                    MessageBox.Show(Me, "The file couldn't be renamed", "Rename File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' After confirmation, deletes the file, drops its thumbnail without a full reload and purges
    ''' the path from the preview and queue; if File.Delete throws, nothing else changes.
    ''' </summary>
    Private Sub mnuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        Dim strFileName As String
        Dim ctrlThumbnail As Control = Me.ThumbPanel1.PopupMenuParent
        With ctrlThumbnail
            strFileName = CType(.Tag, String)
            If MessageBox.Show(Me, "This operation will also remove the """ & Path.GetFileName(strFileName) & """ image from the thumbnails gallery - are you sure you want to continue ?", "Delete File", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Try
                    File.Delete(strFileName)
                    ThumbPanel1.RemoveThumbnail(ctrlThumbnail)
                    RemoveImageFromGallery(strFileName)
                Catch ex As Exception
                    MessageBox.Show(Me, "The file couldn't be deleted", "Delete File", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Updates the thumbnail's Tag and label, the previewed path, then every queue entry equal to
    ''' the old path (case-insensitive), and finally reloads the whole folder.
    ''' </summary>
    Private Sub RenameImage(ByVal thumb As Control, ByVal fileName As String, ByVal newName As String)
        Dim newFileName As String = Path.Combine(Path.GetDirectoryName(fileName), newName)
        thumb.Tag = newFileName
        ThumbPanel1.SetLabel(thumb, newName)
        If String.Compare(strImagePreview, fileName, True) = 0 Then strImagePreview = newFileName

        For index As Integer = 0 To Me.ListBox1.Items.Count - 1
            If String.Compare(CType(Me.ListBox1.Items(index), String), fileName, True) = 0 Then
                Me.ListBox1.Items(index) = newFileName
            End If
        Next

        ' An empty queue disables the print panel instead of refreshing, because
        ' ListButtonRefresh_Click does nothing when there are no items.
        If ListButtonUpdate.Checked = True Then
            If ListBox1.Items.Count = 0 Then
                CPrintPro1.Clear()
                CPrintPro1.Enabled = False
            Else
                ListButtonRefresh_Click(Nothing, Nothing)
            End If
        End If

        tlbReloadThumbnails_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Clears the preview if it shows the file, then removes every queue entry equal to the path,
    ''' ignoring case.
    ''' </summary>
    Private Sub RemoveImageFromGallery(ByVal fileName As String)
        If String.Compare(strImagePreview, fileName, True) = 0 Then
            Me.ImageBox1.Image = Nothing
            strImagePreview = Nothing
        End If


        Dim bFound As Boolean = False
        ' Walks backwards so RemoveAt never shifts an index that has not been visited yet; for [a,
        ' b, a] removing a, index 2 goes, 1 stays, then 0 goes.
        For index As Integer = Me.ListBox1.Items.Count - 1 To 0 Step -1
            If String.Compare(CType(Me.ListBox1.Items(index), String), fileName, True) = 0 Then
                bFound = True
                Me.ListBox1.Items.RemoveAt(index)
            End If
        Next

        ' The print panel is touched only when an entry was actually removed.
        If bFound = True Then
            Me.ListBox1.Refresh()

            If ListButtonUpdate.Checked = True Then
                If ListBox1.Items.Count = 0 Then
                    CPrintPro1.Clear()
                    CPrintPro1.Enabled = False
                Else
                    ListButtonRefresh_Click(Nothing, Nothing)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always reloads DefPath, not whichever folder was last displayed.
    ''' </summary>
    Private Sub tlbReloadThumbnails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbReloadThumbnails.Click
        ThumbPanel1.ClearAll()
        ToolStripStatusLabel1.Text = DefPath
        LoadThumbs(DefPath)
        ToolStripProgressBar1.Value = 0
    End Sub

#End Region

    ''' <summary>
    ''' Any exception from ClearCache is reported as there being nothing to clear.
    ''' </summary>
    Private Sub DeleteCacheToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteCacheToolStripMenuItem.Click
        Select Case MessageBox.Show("Do you what to delete the thumbnail cache directory?", "Ez-PicPrint", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            Case DialogResult.Yes
                Try
                    mThumbs.ClearCache()
                Catch ex As Exception
                    MessageBox.Show("No files to Clear!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                End Try
            Case DialogResult.No
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Small preset: 64x64 thumbnails. The panel is cleared first so every thumbnail is regenerated
    ''' at the new size, and the three size menu items and their flags are kept mutually exclusive
    ''' before the settings are saved.
    ''' </summary>
    Private Sub SmallThumbnailsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SmallThumbnailsToolStripMenuItem.Click

        ThumbPanel1.ClearAll()

        With ThumbPanel1
            .BeginUpdate()
            .MaxThumbnailHeight = 64
            .MaxThumbnailWidth = 64
            .EndUpdate()
        End With

        ThumbnailHeight = 64
        ThumbnailWidth = 64
        ' Spacing is reset to 10 whatever the label setting is.
        ThumbSpace = 10
        ThumbSpace = 10

        ToolStripStatusLabel1.Text = DefPath
        LoadThumbs(DefPath)
        ToolStripProgressBar1.Value = 0
        SmallThumbnailsToolStripMenuItem.Checked = True
        SmallThumbnails = True

        MediumThumbnailsToolStripMenuItem.Checked = False
        MediumThumbnails = False
        LargeThumbnailsToolStripMenuItem.Checked = False
        LargeThumbnails = False
        SaveThumbSettings()
    End Sub

    ''' <summary>
    ''' Large preset: 128x128 thumbnails, otherwise the same steps as the small preset.
    ''' </summary>
    Private Sub LargeThumbnailsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LargeThumbnailsToolStripMenuItem.Click

        ThumbPanel1.ClearAll()

        With ThumbPanel1
            .BeginUpdate()
            .MaxThumbnailHeight = 128
            .MaxThumbnailWidth = 128
            .EndUpdate()
        End With

        ThumbnailHeight = 128
        ThumbnailWidth = 128
        ThumbSpace = 10
        ThumbSpace = 10

        ToolStripStatusLabel1.Text = DefPath
        LoadThumbs(DefPath)
        ToolStripProgressBar1.Value = 0

        LargeThumbnailsToolStripMenuItem.Checked = True
        LargeThumbnails = True

        SmallThumbnailsToolStripMenuItem.Checked = False
        SmallThumbnails = False
        MediumThumbnailsToolStripMenuItem.Checked = False
        MediumThumbnails = False
        SaveThumbSettings()

    End Sub

    ''' <summary>
    ''' Medium preset: 80x80 thumbnails, otherwise the same steps as the small preset.
    ''' </summary>
    Private Sub MediumThumbnailsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MediumThumbnailsToolStripMenuItem.Click

        ThumbPanel1.ClearAll()

        With ThumbPanel1
            .BeginUpdate()
            .MaxThumbnailHeight = 80
            .MaxThumbnailWidth = 80
            .EndUpdate()
        End With

        ThumbnailHeight = 80
        ThumbnailWidth = 80
        ThumbSpace = 10
        ThumbSpace = 10

        ToolStripStatusLabel1.Text = DefPath
        LoadThumbs(DefPath)
        ToolStripProgressBar1.Value = 0
        MediumThumbnailsToolStripMenuItem.Checked = True
        MediumThumbnails = True

        LargeThumbnailsToolStripMenuItem.Checked = False
        LargeThumbnails = False
        SmallThumbnailsToolStripMenuItem.Checked = False
        SmallThumbnails = False
        SaveThumbSettings()
    End Sub

    ''' <summary>
    ''' Reads the item's Checked state as it stands when the handler runs: with labels, the spacing
    ''' widens to 20 to make room for the text, and without them it returns to 10. Both cases
    ''' rebuild the folder, and only ThumbLabel is persisted.
    ''' </summary>
    Private Sub ShowFilenameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowFilenameToolStripMenuItem.Click

        If ShowFilenameToolStripMenuItem.Checked = True Then

            ThumbPanel1.ClearAll()

            With ThumbPanel1
                .BeginUpdate()
                .ThumbSpaceWidth = 20
                .ThumbSpaceHeight = 20
                .ShowLabels = True
                .EndUpdate()
            End With

            ThumbLabel = True

            ToolStripStatusLabel1.Text = DefPath
            LoadThumbs(DefPath)
            ToolStripProgressBar1.Value = 0
        End If

        If ShowFilenameToolStripMenuItem.Checked = False Then

            ThumbPanel1.ClearAll()

            With ThumbPanel1
                .BeginUpdate()
                .ThumbSpaceWidth = 10
                .ThumbSpaceHeight = 10
                .ShowLabels = False
                .EndUpdate()
            End With

            ThumbLabel = False
            ToolStripStatusLabel1.Text = DefPath

            LoadThumbs(DefPath)
            ToolStripProgressBar1.Value = 0
        End If
        SaveThumbSettings()


    End Sub

    ''' <summary>
    ''' Previews the selected queue entry with the same two loader paths as a single thumbnail
    ''' click; any failure, including no selection, is reported as an unsupported format.
    ''' </summary>
    Private Sub ListBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.Click

        Dim img As Image = Nothing
        Try
            Select Case Path.GetExtension(ListBox1.SelectedItem).ToUpper()
                Case ".GIF", ".TIF", ".JPG", ".JPEG", ".PNG", ".BMP"
                    img = Bitmap.FromFile(ListBox1.SelectedItem)
                    strImagePreview = ListBox1.SelectedItem
                    ImageBox1.Image = img

                    Try
                        img.Dispose()
                    Catch

                    End Try

                    ToolStripStatusLabel1.Text = System.IO.Path.GetFileName(ListBox1.SelectedItem)

                Case Else
                    img = imageSource.ReadImage(ListBox1.SelectedItem)
                    strImagePreview = ListBox1.SelectedItem
                    ImageBox1.Image = img
                    ToolStripStatusLabel1.Text = System.IO.Path.GetFileName(ListBox1.SelectedItem)
                    imageSource.DeleteImage(img)

            End Select
        Catch ex As Exception
            MessageBox.Show("File format not supported!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Both branches remove the selected entry after confirmation. Only the auto-update branch also
    ''' refreshes or disables the print panel. With no selection, SelectedIndex is -1, RemoveAt
    ''' throws and the catch shows the generic error.
    ''' </summary>
    Private Sub ListButtonRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListButtonRemove.Click

        Try
            If ListButtonUpdate.Checked = True Then
                If ListBox1.Items.Count > 0 Then
                    Select Case MessageBox.Show(Me, "Delete the selected entry?", "Ez-PicPrint", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        Case DialogResult.Yes
                            ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
                            ListBox1.Refresh()
                            If ListBox1.Items.Count = 0 Then
                                CPrintPro1.Clear()
                                CPrintPro1.Enabled = False
                            Else
                                ListButtonRefresh_Click(Nothing, Nothing)
                            End If
                        Case DialogResult.No
                            Exit Sub
                    End Select
                Else
                    MessageBox.Show("No file to remove!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                End If
            Else
                If ListBox1.Items.Count > 0 Then
                    Select Case MessageBox.Show(Me, "Delete the selected entry?", "Ez-PicPrint", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        Case DialogResult.Yes
                            ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
                            ListBox1.Refresh()

                        Case DialogResult.No
                            Exit Sub
                    End Select
                Else
                    MessageBox.Show("No file to remove!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                End If
            End If
        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show("Error, unknown issue!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

        End Try
    End Sub

    ''' <summary>
    ''' Re-reads every queued path through imageSource (all formats, not only GDI+ ones) into a
    ''' fresh image list and rebuilds the labels in the same order, then hands both to
    ''' CPrintPro1.Init. An empty queue leaves the panel as it is, so callers disable it themselves.
    ''' </summary>
    Private Sub ListButtonRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListButtonRefresh.Click

        Dim img As Image = Nothing
        lblList.Clear()
        Cursor = Cursors.WaitCursor

        If ListBox1.Items.Count > 0 Then
            Me.CPrintPro1.Enabled = True
            Dim ImgList As New List(Of Image)
            For num As Integer = 0 To ListBox1.Items.Count - 1

                img = imageSource.ReadImage(ListBox1.Items(num))
                ImgList.Add(img)
                lblList.Add(System.IO.Path.GetFileName(ListBox1.Items(num)))

            Next

            CPrintPro1.Init(ImgList, lblList, False)
        End If

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Removes entries one at a time: while more than one remains, it selects and removes index 1,
    ''' and then it removes index 0. With 3 items, index 1 is removed twice and then index 0. On an
    ''' empty queue SetSelected(0) throws, which is reported as nothing to clear.
    ''' </summary>
    Private Sub ListButtonClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListButtonClear.Click

        Dim i As Long = 1

        Select Case MessageBox.Show("Do you what to clear the Queue?", "Ez-PicPrint", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            Case DialogResult.Yes
                Try
                    While ListBox1.Items.Count > 1
                        ListBox1.SetSelected(i, True)
                        ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
                        ListBox1.Refresh()
                    End While
                    ListBox1.SetSelected(0, True)
                    ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
                    ListBox1.Refresh()

                    If ListBox1.Items.Count = 0 Then
                        CPrintPro1.Clear()
                        CPrintPro1.Enabled = False
                    End If
                Catch ex As Exception
                    MessageBox.Show("No file to Clear!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                End Try
            Case DialogResult.No
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' The information and edit buttons index Items by SelectedIndex, so they are enabled only
    ''' while a row is selected.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ListButtonImageInformation.Enabled = ListBox1.SelectedIndex >= 0
        btnEditImage.Enabled = ListBox1.SelectedIndex >= 0
    End Sub

    Private Sub ListButtonImageInformation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListButtonImageInformation.Click
        Dim frmImageInformation As New frmImageInformation(imageSource, CType(ListBox1.Items(ListBox1.SelectedIndex), String), ImageBox1.Image)
        frmImageInformation.ShowDialog(Me)
    End Sub

    Private Sub ButtonExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonExit.Click
        Me.Close()
    End Sub

    Private Sub HelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripMenuItem.Click
        ' The help file is expected next to the executable; Process.Start opens it with the
        ' shell's associated viewer, and any failure is reported as a missing file.
        Dim strHelpFilePath As String = System.Windows.Forms.Application.StartupPath & "\help.chm"

        Try
            System.Diagnostics.Process.Start(strHelpFilePath)
        Catch ex As Exception
            MessageBox.Show("Help file missing!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

        End Try
    End Sub

    Private Sub ButtonDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDirectory.Click
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' DefPath changes and is saved even if loading the new folder throws.
            DefPath = FolderBrowserDialog1.SelectedPath
            Try
                ThumbPanel1.ClearAll()
                ToolStripStatusLabel1.Text = FolderBrowserDialog1.SelectedPath
                LoadThumbs(FolderBrowserDialog1.SelectedPath)
            Catch ex As Exception
                MessageBox.Show("One or more File formats not supported!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End Try

            ToolStripProgressBar1.Value = 0
            SaveSettings()
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        frmAbout.Show()
    End Sub

    ''' <summary>
    ''' Opens the editor on the selected queue entry and the current preview. After a save, it
    ''' re-reads and previews the entry, reloads thumbnails when either the original or the saved
    ''' file sits directly in DefPath (exact string match), and always rebuilds the print panel.
    ''' Errors only reset the cursor.
    ''' </summary>
    Private Sub btnEditImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditImage.Click
        Dim frmEdit As New frmEdit(imageSource, imageEffects, CType(ListBox1.Items(ListBox1.SelectedIndex), String), ImageBox1.Image)

        frmEdit.ShowDialog(Me)

        If frmEdit.ImageSaved Then
            Try
                Dim img As Image = imageSource.ReadImage(CType(ListBox1.Items(ListBox1.SelectedIndex), String))
                strImagePreview = CStr(ListBox1.Items(ListBox1.SelectedIndex))
                ImageBox1.Image = img
                img.Dispose()

                'update thumb on change
                If (System.IO.Path.GetDirectoryName(CStr(ListBox1.Items(ListBox1.SelectedIndex))) = DefPath) OrElse (System.IO.Path.GetDirectoryName(frmEdit.ImageSavedPath) = DefPath) Then
                    tlbReloadThumbnails_Click(Nothing, Nothing)
                End If
                ListButtonRefresh_Click(Nothing, Nothing)

            Catch
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Switches to manual zoom and finds the first step not below the current zoom, then moves one
    ''' step up, capped at 1600. From 100 it stops on index 5 and goes to 200; from 60 it stops on
    ''' 75 (index 4) and goes to 100.
    ''' </summary>
    Private Sub ButtonZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonZoomIn.Click
        ImageBox1.SizeMode = ImageBox.ImageBox.SizeModeEnum.Normal
        Dim CurrentZoom As Integer = CInt(Me.ImageBox1.Zoom)
        Dim CurrentZoomIndex As Integer = 0
        While CurrentZoom > Me.ZoomMoments(CurrentZoomIndex) And CurrentZoomIndex < Me.ZoomMoments.Length - 1
            CurrentZoomIndex += 1
        End While
        If CurrentZoomIndex < Me.ZoomMoments.Length - 1 Then
            CurrentZoomIndex += 1
        End If
        Me.ImageBox1.Zoom = Me.ZoomMoments(CurrentZoomIndex)
    End Sub

    ''' <summary>
    ''' Mirror of zoom-in: finds the last step not above the current zoom, then moves one step down,
    ''' floored at 6. From 100 it goes to 75; from 60 it stops on 50 and goes to 25.
    ''' </summary>
    Private Sub ButtonZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonZoomOut.Click
        ImageBox1.SizeMode = ImageBox.ImageBox.SizeModeEnum.Normal
        Dim CurrentZoom As Integer = CInt(Me.ImageBox1.Zoom)
        Dim CurrentZoomIndex As Integer = Me.ZoomMoments.Length - 1
        While CurrentZoom < Me.ZoomMoments(CurrentZoomIndex) And CurrentZoomIndex > 0
            CurrentZoomIndex -= 1
        End While
        If CurrentZoomIndex > 0 Then
            CurrentZoomIndex -= 1
        End If
        Me.ImageBox1.Zoom = Me.ZoomMoments(CurrentZoomIndex)

    End Sub

    Private Sub ButtonNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNormal.Click
        ImageBox1.SizeMode = ImageBox.ImageBox.SizeModeEnum.Normal
        Me.ImageBox1.Zoom = 100F
    End Sub

    Private Sub ButtonFit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFit.Click
        Me.ImageBox1.SizeMode = ImageBox.ImageBox.SizeModeEnum.Fit
        Me.ImageBox1.Mode = ImageBox.ImageBox.ImageBoxMode.Zoom
    End Sub

    ''' <summary>
    ''' Toggles between Pan and Selection; any other mode, such as Zoom set by Fit, goes to Pan.
    ''' </summary>
    Private Sub ButtonPan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPan.Click
        If Me.ImageBox1.Mode = ImageBox.ImageBox.ImageBoxMode.Pan Then
            Me.ImageBox1.Mode = ImageBox.ImageBox.ImageBoxMode.Selection
        Else
            Me.ImageBox1.Mode = ImageBox.ImageBox.ImageBoxMode.Pan
        End If
    End Sub

    ''' <summary>
    ''' A non-empty path becomes the default ICC profile, and empty text clears it to Nothing. The
    ''' value is applied to imageSource for later reads and persisted, but the current preview is
    ''' not reloaded.
    ''' </summary>
    Private Sub tlbSetICCProfile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbSetICCProfile.Click
        Dim f As New frmICCProfile
        If f.ShowDialog(Me) = DialogResult.OK Then
            If Not (f.txtFile.Text = "") And Not (f.txtFile.Text Is Nothing) Then
                DefProfile = f.txtFile.Text
            Else
                DefProfile = Nothing
            End If
            imageSource.DefaultProfile = DefProfile
            SaveSettings()
        End If
    End Sub
End Class
