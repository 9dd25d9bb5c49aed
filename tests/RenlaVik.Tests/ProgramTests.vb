Imports System.Drawing.Imaging
Imports System.Reflection
Imports RenlaVik

Public Class ProgramTests
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "rv" & Guid.NewGuid().ToString("N"))
    Private ReadOnly pics As String = Path.Combine(dir, "pics")
    ''' <summary>
    ''' The cache folder is not created here. The test expects LoadThumbs to create it, since
    ''' Directory.GetFiles throws on a missing folder.
    ''' </summary>
    Private ReadOnly cache As String = Path.Combine(dir, "cache")

    ''' <summary>A JPEG, a PNG, a palette GIF and a TGA (read only through ImgSource).</summary>
    Public Sub New()
        Directory.CreateDirectory(pics)
        ' A 64 x 48 green picture saved in three formats. Saving as GIF reduces it to a palette.
        Using b As New Bitmap(64, 48)
            Graphics.FromImage(b).Clear(Color.Green)
            b.Save(Path.Combine(pics, "a.jpg"), ImageFormat.Jpeg)
            b.Save(Path.Combine(pics, "b.png"), ImageFormat.Png)
            b.Save(Path.Combine(pics, "c.gif"), ImageFormat.Gif)
        End Using
        ' A 40 x 30 picture at 24 bits: 18 header bytes plus 40 x 30 x 3 = 3600 pixel bytes.
        Dim t(18 + 40 * 30 * 3 - 1) As Byte
        ' Bit 5 of the descriptor byte (&H20) puts the origin at the top left.
        t(2) = 2 : t(12) = 40 : t(14) = 30 : t(16) = 24 : t(17) = &H20
        For i As Integer = 18 To t.Length - 1 Step 3
            ' TGA stores pixels as blue, green, red, so each pixel reads as R 10, G 50, B 200.
            ' That is the colour the preview test expects.
            t(i) = 200 : t(i + 1) = 50 : t(i + 2) = 10
        Next
        File.WriteAllBytes(Path.Combine(pics, "d.tga"), t)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    Private Function NewThumbs(panel As ctrlThumbs.ThumbPanel) As Thumbs
        ' ImgSource and the cache folder are set before any LoadThumbs call.
        Dim t As New Thumbs(panel)
        t.imgSource = New ImgSourceLib.ImgSource()
        t.CacheFolder = cache
        Return t
    End Function

    ''' <summary>A main window behind its Load (the licence dialog), with its thumbnail loader.</summary>
    Private Function NewMain() As frmMain
        Dim f As New frmMain()
        ' The form is never shown, so its Load doesn't run. The loader that Load would make is put
        ' into the private mThumbs property by reflection.
        GetType(frmMain).GetProperty("mThumbs", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, NewThumbs(f.ThumbPanel1))
        ' DefPath is shared state. The assembly's tests don't run in parallel, so setting it here
        ' can't race another test.
        Globals.DefPath = pics
        Return f
    End Function

    Private Shared Sub Run(f As frmMain, name As String, ParamArray args() As Object)
        GetType(frmMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, args)
    End Sub

    Private Shared Function Thumb(path As String) As Panel
        ' The clicked thumbnail as the handlers see it: a panel whose Tag holds the file's path.
        Return New Panel() With {.Tag = path}
    End Function

    ''' <summary>
    ''' One left click at (0, 0), passed to the click handlers.
    ''' </summary>
    Private Shared ReadOnly Left As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)

    <Fact>
    Public Sub ThumbnailsComeFromTheCacheTheSecondTime()
        Using panel As New ctrlThumbs.ThumbPanel()
            Dim t As Thumbs = NewThumbs(panel)
            t.LoadThumbs(pics)
            ' All four pictures, the TGA included, are expected as thumbnails, each with one .jpg
            ' and one .tdf in the cache.
            Assert.Equal(4, panel.ThumbsNr)
            Dim jpgs As String() = Directory.GetFiles(cache, "*.jpg")
            Assert.Equal(4, jpgs.Length)
            Assert.Equal(4, Directory.GetFiles(cache, "*.tdf").Length)
            For Each j As String In jpgs
                ' Backdates every cached thumbnail. If the second load rebuilt any of them, its
                ' write time would change and the check below would fail.
                File.SetLastWriteTime(j, New DateTime(2001, 1, 1))
            Next
            t.LoadThumbs(pics)
            Assert.Equal(4, panel.ThumbsNr)
            For Each j As String In jpgs
                Assert.Equal(New DateTime(2001, 1, 1), File.GetLastWriteTime(j))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DeleteCacheEmptiesIt()
        Using panel As New ctrlThumbs.ThumbPanel()
            Dim t As Thumbs = NewThumbs(panel)
            t.LoadThumbs(pics)
            Assert.NotEmpty(Directory.GetFiles(cache))
            t.ClearCache()
            Assert.Empty(Directory.GetFiles(cache))
        End Using
    End Sub

    <Fact>
    Public Sub FolderProfileAndThumbSettingsSurviveARestart()
        Globals.DefPath = pics : Globals.DefProfile = "x.icc"
        Globals.LargeThumbnails = True : Globals.MediumThumbnails = False : Globals.ThumbLabel = False
        ' The Save functions report success as True.
        Assert.True(Globals.SaveSettings())
        Assert.True(Globals.SaveThumbSettings())
        ' The path and profile are cleared and the thumb flags reset to defaults. The values
        ' checked below must therefore come back through LoadSettings and LoadThumbSettings, at
        ' least where they differ from the defaults.
        Globals.DefPath = Nothing : Globals.DefProfile = Nothing
        Globals.LoadDefaultThumbSettings()
        Assert.True(Globals.LoadSettings())
        Assert.True(Globals.LoadThumbSettings())
        Assert.Equal(pics, Globals.DefPath)
        Assert.Equal("x.icc", Globals.DefProfile)
        Assert.True(Globals.LargeThumbnails)
        Assert.False(Globals.ThumbLabel)
    End Sub

    <Fact>
    Public Sub SingleClickPreviewsGdiAndImgSourceFormats()
        Using f As frmMain = NewMain()
            For Each name As String In {"c.gif", "d.tga"}
                ' Cleared each time, so NotNull shows that this click loaded the picture.
                f.ImageBox1.Image = Nothing
                Run(f, "ThumbPanel1_Thumbnail_SingleClicked", Thumb(Path.Combine(pics, name)), Left)
                Assert.NotNull(f.ImageBox1.Image)
            Next
            ' The TGA was previewed last, so its pixel colour is the one read here.
            Assert.Equal(Color.FromArgb(10, 50, 200), CType(f.ImageBox1.Image, Bitmap).GetPixel(5, 5))
        End Using
    End Sub

    <Fact>
    Public Sub ZoomInStepsToTheNextMoment()
        Using f As frmMain = NewMain()
            f.ImageBox1.Zoom = 100
            ' Sender and event args are Nothing. One zoom step in from 100 is expected to reach
            ' 200.
            Run(f, "ButtonZoomIn_Click", Nothing, Nothing)
            Assert.Equal(200.0F, f.ImageBox1.Zoom)
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickQueuesAndPreviews()
        Using f As frmMain = NewMain()
            Dim p As String = Path.Combine(pics, "a.jpg")
            Run(f, "ThumbPanel1_Thumbnail_DoubleClicked", Thumb(p), Left)
            Assert.Equal(p, f.ListBox1.Items(0))
            Assert.NotNull(f.ImageBox1.Image)
        End Using
    End Sub

    <Fact>
    Public Sub RenameRenamesTheThumbAndEveryQueueEntry()
        Using f As frmMain = NewMain()
            Dim p As String = Path.Combine(pics, "a.jpg")
            ' The same path is queued twice, so the rename must reach both entries, not just the
            ' first.
            f.ListBox1.Items.AddRange(New Object() {p, Path.Combine(pics, "b.png"), p})
            Dim th As Panel = Thumb(p)
            Run(f, "ThumbPanel1_Thumbnail_SingleClicked", th, Left)
            ' The test moves the file itself. RenameImage gets the thumb, the old path and the new
            ' name alone, and is expected to update the program's references to the file.
            File.Move(p, Path.Combine(pics, "z.jpg"))
            Run(f, "RenameImage", th, p, "z.jpg")
            Dim z As String = Path.Combine(pics, "z.jpg")
            Assert.Equal(z, th.Tag)
            Assert.Equal(New Object() {z, Path.Combine(pics, "b.png"), z}, f.ListBox1.Items.Cast(Of Object)().ToArray())
            ' Deleting the renamed file blanks its preview.
            Run(f, "RemoveImageFromGallery", z)
            Assert.Null(f.ImageBox1.Image)
        End Using
    End Sub

    <Fact>
    Public Sub DeletedFileLeavesPreviewAndQueue()
        Using f As frmMain = NewMain()
            Dim p As String = Path.Combine(pics, "a.jpg")
            Run(f, "ThumbPanel1_Thumbnail_DoubleClicked", Thumb(p), Left)
            f.ListBox1.Items.AddRange(New Object() {Path.Combine(pics, "b.png"), p})
            ' b.png stays in the queue, while the a.jpg entry and the preview go.
            Run(f, "RemoveImageFromGallery", p)
            Assert.Null(f.ImageBox1.Image)
            Assert.Equal(New Object() {Path.Combine(pics, "b.png")}, f.ListBox1.Items.Cast(Of Object)().ToArray())
        End Using
    End Sub

End Class
