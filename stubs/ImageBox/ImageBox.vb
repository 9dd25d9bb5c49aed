' Stand-in for ImageBox.ImageBox, a third-party picture control that can't be had: shows a copy of
' an image at a zoom in percent or fitted to the control, top-left or centred, and lets the mouse
' pan it (Mode Pan) or draw a selection rectangle (Mode Selection).
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class ImageBox
    Inherits Panel
    Implements ISupportInitialize

    Public Enum SizeModeEnum
        Normal
        Fit
    End Enum
    Public Enum ImagePositionEnum
        TopLeft
        Zoom
    End Enum
    Public Enum ImageBoxMode
        Zoom
        Pan
        Selection
    End Enum
    Public Enum SelectionModeEnum
        Rectangle
    End Enum
    Public Enum SelectionShapeEnum
        Rectangle
    End Enum

    Private m_Image As Image
    Private m_Zoom As Single = 100
    Private m_SizeMode As SizeModeEnum
    Private m_ImagePosition As ImagePositionEnum
    Private m_Mode As ImageBoxMode
    Private m_Offset As PointF
    Private m_Selection As RectangleF
    Private dragStart As Point
    Private dragOffset As PointF
    Private dragging As Boolean

    Public SelectionKeepRatio As Boolean
    Public SelectionMode As SelectionModeEnum
    Public SelectionRatio As Single
    Public SelectionShape As SelectionShapeEnum

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub

    ''' <summary>Keeps nothing: the control works without a key.</summary>
    Public Shared Sub Register(ByVal key As String)
    End Sub

    ''' <summary>Keeps its own copy, so the caller may dispose the image it passed.</summary>
    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal value As Image)
            If m_Image IsNot Nothing Then m_Image.Dispose()
            m_Image = Nothing
            If value IsNot Nothing Then m_Image = New Bitmap(value)
            m_Offset = PointF.Empty
            m_Selection = RectangleF.Empty
            Invalidate()
        End Set
    End Property

    ''' <summary>Percent. With SizeMode Fit it reads the zoom that fits the image.</summary>
    Public Property Zoom() As Single
        Get
            If m_SizeMode = SizeModeEnum.Fit AndAlso m_Image IsNot Nothing Then
                Return CSng(Math.Min(ClientSize.Width / m_Image.Width, ClientSize.Height / m_Image.Height) * 100)
            End If
            Return m_Zoom
        End Get
        Set(ByVal value As Single)
            m_Zoom = value
            Invalidate()
        End Set
    End Property

    Public Property SizeMode() As SizeModeEnum
        Get
            Return m_SizeMode
        End Get
        Set(ByVal value As SizeModeEnum)
            If value = SizeModeEnum.Normal Then m_Zoom = Zoom
            m_SizeMode = value
            If value = SizeModeEnum.Fit Then m_Offset = PointF.Empty
            Invalidate()
        End Set
    End Property

    Public Property ImagePosition() As ImagePositionEnum
        Get
            Return m_ImagePosition
        End Get
        Set(ByVal value As ImagePositionEnum)
            m_ImagePosition = value
            Invalidate()
        End Set
    End Property

    Public Property Mode() As ImageBoxMode
        Get
            Return m_Mode
        End Get
        Set(ByVal value As ImageBoxMode)
            m_Mode = value
            Cursor = If(value = ImageBoxMode.Pan, Cursors.Hand, If(value = ImageBoxMode.Selection, Cursors.Cross, Cursors.Default))
        End Set
    End Property

    ''' <summary>Shift of the image in screen pixels, changed by panning.</summary>
    Public Property ImageOffset() As PointF
        Get
            Return m_Offset
        End Get
        Set(ByVal value As PointF)
            m_Offset = value
            Invalidate()
        End Set
    End Property

    ''' <summary>The selection in image pixels.</summary>
    Public Property CurrentSelection() As RectangleF
        Get
            Return m_Selection
        End Get
        Set(ByVal value As RectangleF)
            m_Selection = value
            Invalidate()
        End Set
    End Property

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

    ''' <summary>Where the whole image lies on the control, in screen pixels.</summary>
    Private Function ImageRect() As RectangleF
        Dim z As Single = Zoom / 100
        Dim w As Single = m_Image.Width * z, h As Single = m_Image.Height * z
        Dim x As Single = 0, y As Single = 0
        If m_ImagePosition = ImagePositionEnum.Zoom Then
            x = (ClientSize.Width - w) / 2
            y = (ClientSize.Height - h) / 2
        End If
        Return New RectangleF(x + m_Offset.X, y + m_Offset.Y, w, h)
    End Function

    Private Function ToImage(ByVal p As Point) As PointF
        Dim r As RectangleF = ImageRect()
        Return New PointF((p.X - r.X) * m_Image.Width / r.Width, (p.Y - r.Y) * m_Image.Height / r.Height)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If m_Image Is Nothing Then Return
        Dim r As RectangleF = ImageRect()
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        e.Graphics.DrawImage(m_Image, r)
        If m_Selection.Width > 0 AndAlso m_Selection.Height > 0 Then
            Dim z As Single = r.Width / m_Image.Width
            Using p As New Pen(Color.Red)
                p.DashStyle = DashStyle.Dash
                e.Graphics.DrawRectangle(p, r.X + m_Selection.X * z, r.Y + m_Selection.Y * z, m_Selection.Width * z, m_Selection.Height * z)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button <> MouseButtons.Left OrElse m_Image Is Nothing Then Return
        dragging = True
        dragStart = e.Location
        dragOffset = m_Offset
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If Not dragging Then Return
        If m_Mode = ImageBoxMode.Pan Then
            ImageOffset = New PointF(dragOffset.X + e.X - dragStart.X, dragOffset.Y + e.Y - dragStart.Y)
        ElseIf m_Mode = ImageBoxMode.Selection Then
            Dim a As PointF = ToImage(dragStart), b As PointF = ToImage(e.Location)
            Dim w As Single = Math.Abs(b.X - a.X), h As Single = Math.Abs(b.Y - a.Y)
            If SelectionKeepRatio AndAlso SelectionRatio > 0 Then h = w / SelectionRatio
            CurrentSelection = New RectangleF(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), w, h)
        End If
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        dragging = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso m_Image IsNot Nothing Then m_Image.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
