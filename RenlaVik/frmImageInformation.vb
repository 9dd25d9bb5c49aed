''' <summary>
''' Lists the facts of the file at path. GDI+ formats are read as they are, so their own pixel
''' format and resolution show; everything else is read through ImgSource, whose bitmap holds
''' only the file's width and height.
''' </summary>
Public Class frmImageInformation

    Public Sub New(ByVal imgSource As ImgSourceLib.ImgSource, ByVal path As String, ByVal image As Image)
        InitializeComponent()
        Dim fi As New IO.FileInfo(path)
        AddFact("Name", fi.Name)
        AddFact("Folder", fi.DirectoryName)
        AddFact("Size", fi.Length.ToString("N0") & " bytes")
        AddFact("Created", fi.CreationTime.ToString())
        AddFact("Modified", fi.LastWriteTime.ToString())

        Dim img As Image
        Dim isGdiFormat As Boolean = True
        Select Case fi.Extension.ToUpper()
            Case ".GIF", ".TIF", ".JPG", ".JPEG", ".PNG", ".BMP"
                img = Image.FromFile(path)
            Case Else
                img = imgSource.ReadImage(path)
                isGdiFormat = False
        End Select
        If img Is Nothing Then Exit Sub
        AddFact("Width", img.Width & " pixels")
        AddFact("Height", img.Height & " pixels")
        If isGdiFormat Then
            AddFact("Bit depth", Image.GetPixelFormatSize(img.PixelFormat) & " bits per pixel")
            AddFact("Resolution", img.HorizontalResolution & " x " & img.VerticalResolution & " dpi")
        End If
        img.Dispose()
    End Sub

    Private Sub AddFact(ByVal name As String, ByVal value As String)
        lvInfo.Items.Add(name).SubItems.Add(value)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
