''' Scopo: Genera una miniatura dell'immagine, mantenendo le proporzioni
Public Class cThumbnail
    Private m_intThumbnailHeight As Integer
    Private m_intThumbnailWidth As Integer
    Private m_intMaxThumbnailHeight As Integer
    Private m_intMaxThumbnailWidth As Integer
    Private m_imgThumbnailImage As Image

    Public Sub New()

    End Sub

    Public Property MaxThumbnailHeight() As Integer
        Get
            Return Me.m_intMaxThumbnailHeight
        End Get
        Set(ByVal Value As Integer)
            Me.m_intMaxThumbnailHeight = Value
        End Set
    End Property

    ''' Imposta la largezza massima che potrà avere la miniatura
    Public Property MaxThumbnailWidth() As Integer
        Get
            Return Me.m_intMaxThumbnailWidth
        End Get
        Set(ByVal Value As Integer)
            Me.m_intMaxThumbnailWidth = Value
        End Set
    End Property

    ''' Ritorna l'altezza della miniatura generata
    Public ReadOnly Property ThumbnailHeight() As Integer
        Get
            Return Me.m_intThumbnailHeight
        End Get
    End Property

    ''' Ritorna la larghezza della miniatura generata
    Public ReadOnly Property ThumbnailWidth() As Integer
        Get
            Return Me.m_intThumbnailWidth
        End Get
    End Property

    ''' Ritorna l'immagine generata
    Public ReadOnly Property ThumbnailImage() As Image
        Get
            Return Me.m_imgThumbnailImage
        End Get
    End Property

    ''' <summary>
    ''' Both branches size from MaxThumbnailHeight; MaxThumbnailWidth only has to be non-zero. If a
    ''' check below fails, the previous ThumbnailImage, width and height are kept.
    ''' </summary>
    Public Sub GenerateThumbnail(ByVal srcImg As Image)

        '
        ' Controlla che le dimensioni impostate siano valide + l'immagine originale
        '
        If m_intMaxThumbnailHeight = 0 Then Exit Sub
        If m_intMaxThumbnailWidth = 0 Then Exit Sub
        If IsNothing(srcImg) Then Exit Sub

        Dim dblImgRatio As Double = srcImg.Height / srcImg.Width

        If srcImg.Height >= srcImg.Width Then
            '
            ' Determina la nuova larghezza
            '
            Dim newHeight As Integer = Me.m_intMaxThumbnailHeight
            ' The Double is rounded on assignment to Integer. Example: a source 200 wide and 300
            ' high with a maximum height of 50 gives ratio 1.5 and width 33.
            Dim newWidth As Integer = newHeight / dblImgRatio
            '
            ' Mantiene le info sulla nuova altezza e larghezza
            '
            Me.m_intThumbnailHeight = newHeight
            Me.m_intThumbnailWidth = newWidth
            '
            ' Modifica le dimensioni dell'immagine
            '
            Me.m_imgThumbnailImage = Me.ResizeImage(srcImg, newWidth, newHeight)

        ElseIf srcImg.Height < srcImg.Width Then
            '
            ' Determina la nuova altezza
            '
            Dim newHeight As Integer = dblImgRatio * Me.m_intMaxThumbnailHeight
            '
            ' Mantiene le info sulla nuova altezza e larghezza
            '
            Me.m_intThumbnailHeight = newHeight
            ' Example: a source 200 wide and 100 high with a maximum height of 50 gives height 25
            ' and width 50.
            Me.m_intThumbnailWidth = Me.m_intMaxThumbnailHeight
            '
            ' Modifica le dimensioni dell'immagine
            '
            Me.m_imgThumbnailImage = Me.ResizeImage(srcImg, Me.m_intMaxThumbnailHeight, newHeight)
        End If

    End Sub

    Private Function ResizeImage(ByVal img As Image, ByVal w As Integer, ByVal h As Integer) As Image
        Dim newImg As New Bitmap(w, h)
        Dim g As Graphics
        ' FromImage is shared, so calling it through the unset variable g is valid.
        g = g.FromImage(newImg)
        ' Filling white first makes transparent parts of the source come out white.
        g.Clear(Color.White)
        g.DrawImage(img, 0, 0, w, h)
        g.Dispose()
        Return newImg
    End Function

End Class
