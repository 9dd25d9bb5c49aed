' Fills a thumbnail panel from the supported image files in a folder or list. It raises a
' percentage Progress event after each image and honours a stop request between images. Each image
' comes either straight from disk or, when Caching is on, through the nested ThumbsCaching helper.
' Built-in formats open with Image.FromFile and the rest through imgSource. The helper keeps a
' scaled JPEG and an XML .tdf record per source file in a cache folder, and rebuilds both when the
' source's creation time or size no longer match the record. It returns the JPEG centred on a
' fixed-size canvas. Cache building and non-built-in formats both read through imgSource, so it
' needs to be set before loading.
Imports System.IO
Imports ctrlThumbs
Imports ImgSourceLib
Imports System.Drawing.Imaging
Imports System.Xml

Public Class Thumbs


    ''' <summary>
    ''' Reader for formats outside the Basic group; it is copied into the cache helper at the start
    ''' of every load.
    ''' </summary>
    Public imgSource As ImgSourceLib.ImgSource = Nothing
    Private ThumbPanel As ctrlThumbs.ThumbPanel

#Region "Properties"
    ''' <summary>
    ''' Copied to curProgressMode when a load starts, so a change made mid-load only takes effect on
    ''' the next load.
    ''' </summary>
    Dim m_ProgressMode As ProgressModeEnum = ProgressModeEnum.BasedOnNrFiles
    Public Property ProgressMode() As ProgressModeEnum
        Get
            Return m_ProgressMode
        End Get
        Set(ByVal Value As ProgressModeEnum)
            m_ProgressMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Raised with a 0–100 percentage after each thumbnail is added.
    ''' </summary>
    Public Event Progress(ByVal Progressed As Integer)
    Dim ProgressTotal As Long
    Dim ProgressDone As Long
    Dim curProgressMode As ProgressModeEnum = ProgressModeEnum.BasedOnNrFiles
#End Region

#Region "Private_fields"
    ''' <summary>
    ''' Groups extensions by how they must be read; only Basic files are opened with Image.FromFile.
    ''' </summary>
    Private Enum ImageGroupEnum
        NONE = -1
        Basic = 0
        Extended = 1
        FPX = 2
        J2000 = 3
        RAW = 4
    End Enum
#End Region

    Public Enum ProgressModeEnum
        BasedOnNrFiles
        BasedOnFilesSizes
    End Enum


#Region "Constructor"
    Public Sub New(ByVal _ThumbPanel As ctrlThumbs.ThumbPanel)

        ThumbPanel = _ThumbPanel
    End Sub
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Keeps only files with supported extensions; On Error Resume Next means errors such as a
    ''' missing folder are skipped rather than raised.
    ''' </summary>
    Public Sub LoadThumbs(ByVal Folder As String)
        On Error Resume Next
        Dim Files As String() = Directory.GetFiles(Folder)
        Dim slist As New List(Of String)
        Dim i As Integer
        For i = 0 To Files.Length - 1
            If (IsSupportedImageFile(Files(i)) = True) Then
                slist.Add(Files(i))
            End If
        Next
        fLoadThumbs(slist)
    End Sub

    ''' <summary>
    ''' Filters the caller's own list in place. Stepping i back after RemoveAt re-examines slot i,
    ''' which now holds the next item, so ["a.jpg","b.txt","c.png"] becomes ["a.jpg","c.png"].
    ''' </summary>
    Public Sub LoadThumbs(ByVal Files As List(Of String))
        Dim i As Integer = 0
        While (i < Files.Count)
            If IsSupportedImageFile(Files(i)) = False Then
                Files.RemoveAt(i)
                i -= 1
            End If
            i += 1
        End While
        fLoadThumbs(Files)
    End Sub

    ''' <summary>
    ''' Only sets a flag. The loading loop sees it at its next check, and the loop's DoEvents calls
    ''' are what let this run during a load.
    ''' </summary>
    Public Sub StopLoading()
        mStopLoading = True
    End Sub

#End Region


    Private mStopLoading As Boolean

#Region "Private"
    ''' <summary>
    ''' Clears the panel and fixes the progress total before the loop. Each file's image is then
    ''' added with the file name as caption and the full path alongside. DoEvents keeps the UI
    ''' responsive, and the stop flag is checked both before an image is added and after progress is
    ''' raised.
    ''' </summary>
    Private Sub fLoadThumbs(ByVal Files As List(Of String))
        On Error Resume Next
        mStopLoading = False

        m_ThumbsCaching.imgSource = imgSource
        curProgressMode = m_ProgressMode

        ThumbPanel.ClearAll()

        ProgressTotal = EstimateProgressTotal(Files)
        ProgressDone = 0
        Dim i As Integer
        For i = 0 To Files.Count - 1
            Dim Img As Image = Nothing

            If (Caching) Then
                Img = m_ThumbsCaching.LoadThumbImage(Files(i))
            Else
                Img = LoadImage(Files(i))
            End If

            If mStopLoading = True Then Exit For
            Application.DoEvents()
            ThumbPanel.AddImage(Img, Path.GetFileName(Files(i)), Files(i))
            Img.Dispose()

            ProgressDone = UpdateProgressDone(Files(i), ProgressDone)
            ' Example in BasedOnFilesSizes: files of 300 and 700 bytes give a total of 1000, so
            ' the event reports 30 and then 100. Math.Min keeps the value at most 100, even if a
            ' file grew after the estimate.
            RaiseEvent Progress(Math.Min(100, CInt((ProgressDone / ProgressTotal) * 100)))

            Application.DoEvents()
            If mStopLoading = True Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Adds 1 per file or the file's byte length, matching the units of EstimateProgressTotal so
    ''' the ratio reaches 100 at the last file.
    ''' </summary>
    Private Function UpdateProgressDone(ByVal File As String, ByVal curProgressDone As Long) As Long
        Select Case curProgressMode
            Case ProgressModeEnum.BasedOnNrFiles
                Return curProgressDone + 1
            Case ProgressModeEnum.BasedOnFilesSizes
                Dim fi As New FileInfo(File)
                Return curProgressDone + fi.Length
            Case Else
                Return curProgressDone
        End Select

    End Function

    ''' <summary>
    ''' Computed once per load; in size mode, every file is stat-ed up front to sum the lengths.
    ''' </summary>
    Private Function EstimateProgressTotal(ByVal Files As List(Of String)) As Long
        Select Case curProgressMode
            Case ProgressModeEnum.BasedOnNrFiles
                Return Files.Count
            Case ProgressModeEnum.BasedOnFilesSizes
                Dim total As Long = 0
                Dim i As Integer
                For i = 0 To Files.Count - 1
                    Dim fi As New FileInfo(Files(i))
                    total += fi.Length
                Next
                Return total
            Case Else
                Return 0
        End Select

    End Function

#End Region

    ''' <summary>
    ''' For "photo.JPG", Path.GetExtension gives ".JPG" and dropping the dot leaves "JPG", which is
    ''' matched case-insensitively. A name without an extension gives "" and is unsupported.
    ''' </summary>
    Public Function IsSupportedImageFile(ByVal FileName As String) As Boolean
        Dim ext As String = Path.GetExtension(FileName)
        If ext <> "" Then ext = ext.Substring(1)
        Return IsSupportedFormat(ext)
    End Function

    Public Function IsSupportedFormat(ByVal Ext As String) As Boolean
        If GetImageGroup(Ext) = ImageGroupEnum.NONE Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Unlisted extensions, "JPEG" among them, return NONE.
    ''' </summary>
    Private Function GetImageGroup(ByVal Ext As String) As ImageGroupEnum
        Select Case Ext.ToUpper
            Case "GIF", "TIF", "TIFF", "JPG", "PNG", "BMP"
                Return ImageGroupEnum.Basic
            Case "PSD", "PCD", "TGA", "PCX", "WBMP", "WMF", "EMF"
                Return ImageGroupEnum.Extended
            Case "PAX", "TLA", "PBM", "PGM", "PPM"
                Return ImageGroupEnum.Extended
            Case "FPX"
                Return ImageGroupEnum.FPX
            Case "JP2", "J2K"
                Return ImageGroupEnum.J2000
            Case "NEF", "RAF", "ORF", "CRW"
                Return ImageGroupEnum.RAW
        End Select
        Return ImageGroupEnum.NONE
    End Function

#Region "ImageLoads"
    ''' <summary>
    ''' Basic formats use Image.FromFile; every other extension, including unsupported ones, goes to
    ''' imgSource.ReadImage.
    ''' </summary>
    Public Function LoadImage(ByVal FileName As String) As Image

        Dim ext As String = Path.GetExtension(FileName)
        If ext <> "" Then ext = ext.Substring(1)
        ext = ext.ToUpper
        LoadImage = Nothing
        Select Case GetImageGroup(ext)
            Case ImageGroupEnum.Basic
                LoadImage = Image.FromFile(FileName)
            Case Else
                LoadImage = imgSource.ReadImage(FileName)
        End Select
    End Function

#End Region

#Region "ImageCahing"
    Private m_ThumbsCaching As New ThumbsCaching
    ''' <summary>
    ''' On by default, so loads go through the thumbnail cache unless it is turned off.
    ''' </summary>
    Private m_Caching As Boolean = True
    Public Property Caching() As Boolean
        Get
            Return m_Caching
        End Get
        Set(ByVal Value As Boolean)
            m_Caching = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts from the helper's default because m_ThumbsCaching is declared, and so initialized,
    ''' earlier; the setter keeps both values in step.
    ''' </summary>
    Dim m_CacheFolder As String = m_ThumbsCaching.CacheFolder
    Public Property CacheFolder() As String
        Get
            Return m_CacheFolder
        End Get
        Set(ByVal Value As String)

            m_CacheFolder = Value
            m_ThumbsCaching.CacheFolder = Value
        End Set
    End Property

    ''' <summary>
    ''' Removes only .jpg and .tdf files from the cache folder.
    ''' </summary>
    Public Sub ClearCache()
        m_ThumbsCaching.DeleteThumbsCache()
    End Sub
    ''' <summary>
    ''' Each source image has one cache entry, made of &lt;coded name&gt;.jpg and &lt;coded
    ''' name&gt;.tdf in the cache folder.
    ''' </summary>
    Private Class ThumbsCaching

        ''' <summary>
        ''' GetCacheFolder strips a leading backslash and resolves a relative value against the
        ''' executable's folder.
        ''' </summary>
        Public CacheFolder As String = "\cache"
        Public ThumbsQuality As Integer = 100
        ''' <summary>
        ''' Bounding box for cached JPEGs and the size of the canvas LoadThumbImage returns.
        ''' </summary>
        Public ThumbsW As Integer = 256
        Public ThumbsH As Integer = 256
        Public imgSource As ImgSourceLib.ImgSource = Nothing

        ''' <summary>
        ''' Metadata read back from a .tdf record; ThumbValid compares only CreationDate and
        ''' FileSize.
        ''' </summary>
        Private Class ImageInfo
            Public CreationDate As DateTime
            Public ImageSize As System.Drawing.Size
            Public FileSize As Long
            Public ImageType As String

            ''' <summary>
            ''' Reads the .tdf that CreateThumb writes.
            ''' </summary>
            Public Shared Function LoadFromFile(ByVal FileName As String) As ImageInfo
                Dim Info As New ImageInfo
                Dim Reader As New XmlTextReader(FileName)
                ' MoveToContent lands on the root ThumbData element, whose attributes hold every
                ' value. CreationTime is a Windows file time, converted back with FromFileTime.
                Reader.MoveToContent()
                Info.ImageSize = New System.Drawing.Size(CInt(Reader.GetAttribute("ImageSizeWidth")), CInt(Reader.GetAttribute("ImageSizeHeight")))
                Info.ImageType = Reader.GetAttribute("ImageType")
                Info.FileSize = CLng(Reader.GetAttribute("FileSize"))
                Info.CreationDate = DateTime.FromFileTime(CLng(Reader.GetAttribute("CreationTime")))
                Reader.Close()
                Return Info
            End Function
        End Class


        ''' <summary>
        ''' Flattens the full path into one unique file name: "C:\Pics\Trip\beach.jpg" becomes
        ''' "C``Pics`Trip`beach_jpg". Keeping the extension after "_" stops files that differ only
        ''' by extension from colliding.
        ''' </summary>
        Private Function CodedFileName(ByVal File As FileInfo) As String
            Dim tmp As String
            tmp = File.DirectoryName
            tmp = tmp.Replace(":\", "``")
            tmp = tmp.Replace(Path.DirectorySeparatorChar, "`"c)
            tmp = tmp + "`" + File.Name.Remove(File.Name.Length - File.Extension.Length) + "_" + File.Extension.Split("."c)(1)
            CodedFileName = tmp
        End Function

        ''' <summary>
        ''' The result always ends with the separator and the folder is created if missing. A failed create is
        ''' not reported.
        ''' </summary>
        Private Function GetCacheFolder() As String
            On Error Resume Next

            Dim tmp As String = CacheFolder
            If (tmp.Length > 0) Then
                If tmp(0) = "\" Then tmp = tmp.Substring(1)
            End If

            'convert to full path if it is not
            If System.IO.Path.IsPathRooted(tmp) = False Then
                tmp = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), tmp)
            End If

            'assure that it ends with the separator
            If ((tmp.Length = 0) OrElse (tmp(tmp.Length - 1) <> Path.DirectorySeparatorChar)) Then
                tmp += Path.DirectorySeparatorChar

            End If

            'Create it, if it does not exist
            If (Directory.Exists(tmp) = False) Then
                Directory.CreateDirectory(tmp)
            End If

            'And return the path
            Return tmp


        End Function


        ''' <summary>
        ''' Matches encoders on FormatDescription case-insensitively, treating "jpg" as "jpeg";
        ''' returns Nothing when no encoder matches.
        ''' </summary>
        Private Function GetEncoderInfo(ByVal type As String) As ImageCodecInfo
            Dim j As Integer
            Dim encoders As ImageCodecInfo()

            If (String.Compare(type, "jpg", True) = 0) Then type = "jpeg"

            encoders = ImageCodecInfo.GetImageEncoders()

            For j = 0 To encoders.Length - 1
                Dim ie As ImageCodecInfo
                ie = encoders(j)
                If String.Compare(ie.FormatDescription, type, True) = 0 Then
                    Return ie
                End If
            Next j
            Return Nothing
        End Function

        Public Function LoadThumbImage(ByVal file As String) As Image
            On Error Resume Next
            Return LoadThumbImage(New FileInfo(file))
        End Function

        ''' <summary>
        ''' A valid cached JPEG is drawn centred on a transparent ThumbsW x ThumbsH canvas; a
        ''' 256x128 thumbnail lands at x=0, y=64. A missing or stale entry is built first and then
        ''' loaded by calling this method again. Any exception returns Nothing.
        ''' </summary>
        Public Function LoadThumbImage(ByVal File As FileInfo) As Image
            Try
                If ThumbValid(File) = True Then
                    Dim Img As Image = Image.FromFile(GetCacheFolder() + CodedFileName(File) + ".jpg")

                    Dim bmp As Bitmap = New Bitmap(ThumbsW, ThumbsH)

                    bmp.MakeTransparent()
                    Dim dc As Graphics = Graphics.FromImage(bmp)
                    Dim x As Single = (ThumbsW - Img.Width) / 2
                    Dim y As Single = (ThumbsH - Img.Height) / 2
                    dc.DrawImage(Img, x, y)
                    dc.Dispose()
                    Img.Dispose()
                    Return bmp

                ElseIf (CreateThumb(File) = True) Then
                    Return LoadThumbImage(File)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Scales the source to fit ThumbsW x ThumbsH with its aspect ratio kept. A 1024x512 source
        ''' has ratio 2 ≥ 1, so it becomes 256 wide and 256/1024*512 = 128 high; taller sources are
        ''' bound by height instead.
        ''' </summary>
        Function CreateThumb(ByVal File As FileInfo) As Boolean

            Try
                Dim Img As Image = Nothing
                Img = imgSource.ReadImage(File.FullName)

                Dim X As Single = Img.Width
                Dim Y As Single = Img.Height
                Dim FitWidth As Single, FitHeight As Single
                If ((ThumbsW / ThumbsH) <= (X / Y)) Then
                    FitWidth = ThumbsW
                    FitHeight = ThumbsW / X * Y
                Else
                    FitHeight = ThumbsH
                    FitWidth = ThumbsH * X / Y
                End If

                Dim Bmp As New System.Drawing.Bitmap(CInt(FitWidth), CInt(FitHeight), System.Drawing.Imaging.PixelFormat.Format32bppRgb)

                Dim Gx As Graphics = System.Drawing.Graphics.FromImage(Bmp)
                Gx.DrawImage(Img, 0, 0, FitWidth, FitHeight)
                Gx.Dispose()
                Dim jgpEncoder As ImageCodecInfo = GetEncoderInfo("jpeg")
                Dim myEncoderParameters As New EncoderParameters(1)
                ' Quality is passed as a Long, the type the JPEG quality parameter takes.
                Dim myEncoderParameter As New EncoderParameter(Encoder.Quality, CLng(ThumbsQuality))
                myEncoderParameters.Param(0) = myEncoderParameter
                Bmp.Save(GetCacheFolder() & CodedFileName(File) & ".jpg", jgpEncoder, myEncoderParameters)

                ' The record is written after the JPEG, and ThumbValid requires it, so a JPEG
                ' without its record is treated as stale and rebuilt.
                Dim Writer As New XmlTextWriter(GetCacheFolder() & CodedFileName(File) & ".tdf", System.Text.Encoding.Unicode)
                Writer.Formatting = Formatting.Indented
                Writer.WriteStartElement("ThumbData")
                Writer.WriteAttributeString("ImageSizeWidth", CStr(Img.Width))
                Writer.WriteAttributeString("ImageSizeHeight", CStr(Img.Height))
                Writer.WriteAttributeString("ImagePixelFormat", Img.PixelFormat.ToString)
                ' The extension without its leading dot.
                Writer.WriteAttributeString("ImageType", File.Extension.Remove(0, 1))
                Writer.WriteAttributeString("FileSize", CStr(File.Length))
                ' Stored as a file time so ThumbValid can compare it exactly after the round trip.
                Writer.WriteAttributeString("CreationTime", CStr(File.CreationTime.ToFileTime()))
                Writer.WriteEndElement()
                Writer.Close()

                Img.Dispose()
                Bmp.Dispose()
                Return True
            Catch e As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Valid only when the record exists and its creation time and size both equal the source
        ''' file's current values; any difference forces CreateThumb.
        ''' </summary>
        Public Function ThumbValid(ByVal File As FileInfo) As Boolean

            Dim InfoF As New FileInfo(GetCacheFolder() & CodedFileName(File) & ".tdf")
            If (InfoF.Exists = True) Then
                Dim Info As ImageInfo = ImageInfo.LoadFromFile(GetCacheFolder() + CodedFileName(File) + ".tdf")
                If ((Info.CreationDate <> File.CreationTime) OrElse (Info.FileSize <> File.Length)) Then
                    ThumbValid = False
                Else
                    ThumbValid = True
                End If
            Else
                ThumbValid = False
            End If
        End Function

        ''' <summary>
        ''' Errors are ignored, and files with other extensions in the folder are left in place.
        ''' </summary>
        Public Sub DeleteThumbsCache()
            On Error Resume Next
            Dim Files As String() = Directory.GetFiles(GetCacheFolder, "*.*")
            Dim i As Integer
            Dim ext As String
            For i = 0 To Files.Length - 1
                ext = Path.GetExtension(Files(i)).ToLower
                If ext = ".jpg" OrElse ext = ".tdf" Then
                    File.Delete(Files(i))
                End If
            Next
        End Sub

    End Class

#End Region


End Class
