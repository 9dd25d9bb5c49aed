''' <summary>
''' Edits the file at path: every effect panel is listed by name, the chosen one is shown with a
''' preview of its result, Apply makes that result the current image, and the text tool writes
''' text onto it. Save writes back to path, Save As to a copy; ImageSaved and ImageSavedPath tell
''' the caller.
''' </summary>
Public Class frmEdit
    Public ImageSaved As Boolean = False
    Public ImageSavedPath As String = Nothing

    Private imgSource As ImgSourceLib.ImgSource
    Private imgEffects As ImgSourceLib.ImgEffects
    Private path As String
    Private curImage As Image
    ' One panel for each entry of lstEffects; the entry after the last panel is the text tool.
    Private Effects As New List(Of ctlEffect)

    ''' <summary>
    ''' The picture is read from path, so image (the caller's preview) is not used.
    ''' </summary>
    Public Sub New(ByVal imgSource As ImgSourceLib.ImgSource, ByVal imgEffects As ImgSourceLib.ImgEffects, ByVal path As String, ByVal image As Image)
        InitializeComponent()
        Me.imgSource = imgSource
        Me.imgEffects = imgEffects
        Me.path = path
        curImage = imgSource.ReadImage(path)
        picPreview.Image = curImage

        For Each name As String In ctlEffectWithNoArg.EffectNames
            Dim c As New ctlEffectWithNoArg
            c.EffectName = name
            AddEffect(name, c)
        Next
        For Each name As String In ctlEffectSimpleFilter.EffectNames
            Dim c As New ctlEffectSimpleFilter
            c.EffectName = name
            AddEffect(name, c)
        Next
        AddEffect("Adaptive Unsharp Mask", New ctlEffectAdaptiveUnsharpMask)
        AddEffect("Adjust Color Balance", New ctlEffectAdjustColorBalance)
        AddEffect("Adjust Levels", New ctlEffectAdjustLevels)
        AddEffect("Adjust Tint", New ctlEffectAdjustTint)
        AddEffect("Auto Brightness", New ctlEffectAutoBrightness)
        AddEffect("Blur", New ctlEffectBlur)
        AddEffect("Denoising", New ctlEffectDenoising)
        AddEffect("Gaussian Noise", New ctlEffectGaussianNoise)
        AddEffect("Oil Paint", New ctlEffectOilPaint)
        AddEffect("Sharpen", New ctlEffectSharpen)
        AddEffect("Soft Focus", New ctlEffectSoftFocus)
        lstEffects.Items.Add("Text")
        cboAlignment.SelectedIndex = 0
    End Sub

    Private Sub AddEffect(ByVal name As String, ByVal c As ctlEffect)
        c.imgSource = imgSource
        c.imgEffects = imgEffects
        AddHandler c.ParamsChanged, AddressOf RefreshPreview
        Effects.Add(c)
        lstEffects.Items.Add(name)
    End Sub

    ''' <summary>
    ''' Shows the chosen panel and its preview, or the text tool with its options.
    ''' </summary>
    Private Sub lstEffects_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstEffects.SelectedIndexChanged
        pnlEffect.Controls.Clear()
        ctlText.LoseFocus()
        ctlText.Visible = TextChosen()
        pnlTextOptions.Visible = TextChosen()
        If lstEffects.SelectedIndex < 0 Then Exit Sub
        If TextChosen() Then
            ShowImage(curImage)
            PlaceText(ctlText.Location)
            ctlText.SetFocus()
        Else
            Dim c As ctlEffect = Effects(lstEffects.SelectedIndex)
            c.InitialImage = curImage
            pnlEffect.Controls.Add(c)
            RefreshPreview()
        End If
    End Sub

    Private Function TextChosen() As Boolean
        Return lstEffects.SelectedIndex = Effects.Count
    End Function

    Private Sub RefreshPreview()
        Dim img As Image = Effects(lstEffects.SelectedIndex).ApplyEffect(curImage)
        If img Is Nothing Then img = curImage
        ShowImage(img)
    End Sub

    ''' <summary>
    ''' Shows img, disposing the preview it replaces unless that is the current image.
    ''' </summary>
    Private Sub ShowImage(ByVal img As Image)
        Dim old As Image = picPreview.Image
        picPreview.Image = img
        If old IsNot Nothing AndAlso old IsNot curImage AndAlso old IsNot img Then old.Dispose()
    End Sub

    ''' <summary>
    ''' The preview is shown at full size, so a point on it is a point of the picture: the text
    ''' tool goes there, over the part of the picture it covers.
    ''' </summary>
    Private Sub PlaceText(ByVal pt As Point)
        ctlText.Location = pt
        Dim bg As New Bitmap(ctlText.Width, ctlText.Height)
        Dim gr As Graphics = Graphics.FromImage(bg)
        gr.DrawImage(curImage, New Rectangle(0, 0, bg.Width, bg.Height), New Rectangle(pt, ctlText.Size), GraphicsUnit.Pixel)
        gr.Dispose()
        ctlText.BackgroundImage = bg
    End Sub

    Private Sub picPreview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picPreview.MouseDown
        If TextChosen() Then
            PlaceText(e.Location)
            ctlText.SetFocus()
        End If
    End Sub

    Private Sub btnFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFont.Click
        dlgFont.Font = ctlText.TextFont
        If dlgFont.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then ctlText.TextFont = dlgFont.Font
    End Sub

    Private Sub btnColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnColor.Click
        dlgColor.Color = ctlText.TextColor
        If dlgColor.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then ctlText.TextColor = dlgColor.Color
    End Sub

    ''' <summary>
    ''' The items are in the order of HorizontalAlignment: Left, Right, Center.
    ''' </summary>
    Private Sub cboAlignment_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAlignment.SelectedIndexChanged
        ctlText.TextAlignment = CType(cboAlignment.SelectedIndex, HorizontalAlignment)
    End Sub

    ''' <summary>
    ''' With the text tool shown, its text is drawn onto a copy of the picture where the tool
    ''' lies; otherwise the previewed result becomes the current image.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        If TextChosen() Then
            ctlText.LoseFocus()
            Dim img As Image = CType(curImage.Clone(), Image)
            Dim gr As Graphics = Graphics.FromImage(img)
            ctlText.DrawText(gr, ctlText.Left, ctlText.Top, ctlText.Width)
            gr.Dispose()
            ctlText.Text = ""
            curImage = img
            ShowImage(curImage)
            PlaceText(ctlText.Location)
        ElseIf picPreview.Image IsNot Nothing Then
            curImage = picPreview.Image
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveImage(path)
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAs.Click
        dlgSaveAs.InitialDirectory = IO.Path.GetDirectoryName(path)
        dlgSaveAs.FileName = IO.Path.GetFileName(path)
        If dlgSaveAs.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then SaveImage(dlgSaveAs.FileName)
    End Sub

    ''' <summary>
    ''' Writes the current image in the format of fileName's extension. A JPEG goes through
    ''' ImgSource at the quality frmJPEGQuality asks for, with the profile it names embedded when
    ''' its box is ticked.
    ''' </summary>
    Private Sub SaveImage(ByVal fileName As String)
        Try
            Select Case IO.Path.GetExtension(fileName).ToUpper()
                Case ".JPG", ".JPEG"
                    Dim f As New frmJPEGQuality
                    f.ShowProfileOption()
                    If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
                    Dim profile As ImgSourceLib.ImgSource.ICCProfile = Nothing
                    If f.chkEmbedProfile.Checked Then
                        Dim data() As Byte = IO.File.ReadAllBytes(f.dlgOpen.FileName)
                        profile = New ImgSourceLib.ImgSource.ICCProfile
                        profile.handle = Runtime.InteropServices.Marshal.AllocHGlobal(data.Length)
                        Runtime.InteropServices.Marshal.Copy(data, 0, profile.handle, data.Length)
                        profile.ICCLenght = CUInt(data.Length)
                        imgSource.SetOutputICCProfile(profile)
                    End If
                    Dim written As UInteger = imgSource.WriteJPG(fileName, curImage, CUInt(f.nudQuality.Value), Nothing, False, 0UI)
                    If profile IsNot Nothing Then
                        imgSource.SetOutputICCProfile(Nothing)
                        Runtime.InteropServices.Marshal.FreeHGlobal(profile.handle)
                    End If
                    If written = 0 Then Throw New IO.IOException(fileName)
                Case ".PNG"
                    curImage.Save(fileName, Imaging.ImageFormat.Png)
                Case ".BMP"
                    curImage.Save(fileName, Imaging.ImageFormat.Bmp)
                Case ".GIF"
                    curImage.Save(fileName, Imaging.ImageFormat.Gif)
                Case ".TIF", ".TIFF"
                    curImage.Save(fileName, Imaging.ImageFormat.Tiff)
                Case Else
                    MessageBox.Show(Me, "This file format can't be saved!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
            End Select
            ImageSaved = True
            ImageSavedPath = fileName
        Catch ex As Exception
            MessageBox.Show(Me, "The image couldn't be saved!", "Ez-PicPrint", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
