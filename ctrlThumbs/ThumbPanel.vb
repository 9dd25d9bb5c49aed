Public Class ThumbPanel

#Region "Enumarations & Events"

    Enum LayoutModeEnum
        Column
        Row
        None
    End Enum

    ''' <summary>
    ''' Both events pass the clicked thumb panel, whose Tag holds the strTag given to AddImage.
    ''' </summary>
    Event Thumbnail_SingleClicked(ByRef ctrlControl As Control, ByVal e As System.Windows.Forms.MouseEventArgs)
    Event Thumbnail_DoubleClicked(ByRef ctrlControl As Control, ByVal e As System.Windows.Forms.MouseEventArgs)

#End Region

    ''' <summary>
    ''' pnlThumbs, lblLabels and imgThumbs are parallel lists. One index addresses a panel, its
    ''' label and its stored copy, so every add and remove must touch all three.
    ''' </summary>
    Private pnlThumbs As New List(Of Panel)                 'Raccolta dei thumbnail esistenti
    Private lblLabels As New List(Of Label)                 'Raccolta delle etichette esistenti
    Private imgThumbs As New List(Of Image)
    ''' <summary>
    ''' Equals the thumb count. AddImage uses it as the new entry's index before incrementing it.
    ''' </summary>
    Private m_thumbsNr As Integer = 0

    Private mnuPopup As ContextMenuStrip = Nothing          'Raccolta dei menù pop-up a cui assegnare il click destro sulla miniatura
    Private m_PopupMenuParent As Control = Nothing
    'Client Properties
    Private m_layout As LayoutModeEnum                      'Strategia orientativa del layout
    Private m_thumbsPerRow As Integer                       'Numero di miniature per riga
    Private m_thumbsPerColumn As Integer                    'Numero di miniature per colonna
    Private m_ShowLabels As Boolean                         'True mostra le eticchette delle miniature, False le nasconde
    Private m_LabelFont As Font                             'Font usato nle etichette
    Private labelHeight As Integer                          'Altezza dell'etichetta
    Private m_ThumbMaxWidth As Integer                      'Larghezza massima della miniatura
    Private m_ThumbMaxHeight As Integer                     'Altezza massima della miniatura
    Private m_ThumbSpaceWidth As Integer                    'Spazio orizzontale fra le miniature
    Private m_ThumbSpaceHeight As Integer                   'Spazio verticale fra le miniature
    Private m_ThumbTotalSpaceH As Integer                   'Spazio verticale totale fra le miniature (spazio verticale + etichera)
    Private m_ThumbBackColor As Color = Color.White         'Colore di sfondo della miniatua
    Private m_LabelTextColor As Color = Color.Black         'Colore del testp dell'etichetta

    Private _updating As Boolean = False                     'Flag usato nell'update del controllo
    Private updateFonts As Boolean = False                  'indica al controllo che è stato modificata la proprietà LabelFont

    Private Const StoredImgW As Integer = 256
    Private Const StoredImgH As Integer = 256


#Region "Class Contructor"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetDefaultSettings()
    End Sub

#End Region


#Region "Internal Methods"

    '
    'Imposta alcune variabili al valore di default
    '
    Private Sub SetDefaultSettings()
        m_layout = LayoutModeEnum.Column
        m_thumbsPerRow = 0
        m_thumbsPerColumn = 0
        ' This goes through the property, which sets labelHeight. m_ShowLabels is still False
        ' here, so no layout runs.
        LabelFont = Me.Font
        m_ShowLabels = True
        m_ThumbMaxWidth = 50
        m_ThumbMaxHeight = 50
        ThumbSpaceWidth = 10
        ' This must come after m_ShowLabels is set, because the setter adds labelHeight to
        ' m_ThumbTotalSpaceH only when labels are shown.
        ThumbSpaceHeight = 10
    End Sub

#End Region

#Region "External Properties & Methods"

    '
    'Indica il numero di miniature nel controllo
    '
    Public ReadOnly Property ThumbsNr() As Integer
        Get
            ' Each thumb puts one panel and one label into pnlMain, so half the control count is
            ' the thumb count, as long as nothing else is added to pnlMain.
            Return Me.pnlMain.Controls.Count / 2
        End Get
    End Property
    Public Property PopupMenu() As ContextMenuStrip
        Get
            Return mnuPopup
        End Get
        Set(ByVal Value As ContextMenuStrip)
            mnuPopup = Value
        End Set
    End Property

    Public ReadOnly Property PopupMenuParent() As Control
        Get
            Return m_PopupMenuParent
        End Get
    End Property

    Public Property PanelBorder() As BorderStyle
        Get
            Return pnlMain.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            pnlMain.BorderStyle = Value
        End Set
    End Property

    Public Property PanelBackColor() As Color
        Get
            Return pnlMain.BackColor
        End Get
        Set(ByVal value As Color)
            pnlMain.BackColor = value
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    Public Property PanelBackGroundImage() As Image
        Get
            Return pnlMain.BackgroundImage
        End Get
        Set(ByVal value As Image)
            pnlMain.BackgroundImage = value
        End Set
    End Property

    Public Property PanelCursor() As System.Windows.Forms.Cursor
        Get
            Return pnlMain.Cursor
        End Get
        Set(ByVal value As System.Windows.Forms.Cursor)
            pnlMain.Cursor = value
        End Set
    End Property

    Public Property MaxThumbnailWidth() As Integer
        Get
            Return Me.m_ThumbMaxWidth
        End Get
        Set(ByVal value As Integer)
            ' This does not rearrange. Existing thumbs take the new size at the next
            ' ArrangeThumbs; thumbs added afterwards take it at once.
            Me.m_ThumbMaxWidth = value
        End Set
    End Property

    Public Property MaxThumbnailHeight() As Integer
        Get
            Return Me.m_ThumbMaxHeight
        End Get
        Set(ByVal value As Integer)
            Me.m_ThumbMaxHeight = value
        End Set
    End Property


    ''' Imposta lo spazio orizzontale fra i Thumbnail
    Public Property ThumbSpaceWidth() As Integer
        Get
            Return Me.m_ThumbSpaceWidth
        End Get
        Set(ByVal value As Integer)
            Me.m_ThumbSpaceWidth = value
            Me.AutoUpdate()
        End Set
    End Property

    ''' Imposta lo spazio verticale fra i Thumbnail
    Public Property ThumbSpaceHeight() As Integer
        Get
            Return Me.m_ThumbSpaceHeight
        End Get
        Set(ByVal value As Integer)
            Me.m_ThumbSpaceHeight = value
            ' The vertical step includes the label height when labels are shown. Example: spacing
            ' 10 and a font height of 13 give 23.
            Me.m_ThumbTotalSpaceH = Me.m_ThumbSpaceHeight + IIf(Me.m_ShowLabels, Me.labelHeight, 0)
            Me.AutoUpdate()
        End Set
    End Property

    ''' Imposta il colore di sfondo delle thumb
    Public Property ThumbBackColor() As Color
        Get
            Return Me.m_ThumbBackColor
        End Get
        Set(ByVal value As Color)
            Me.m_ThumbBackColor = value
            Me.UpdateThumbsBackColor(Me.m_ThumbBackColor)
        End Set
    End Property

    ''' Imposta il colore delle etichette
    Public Property LabelTextColor() As Color
        Get
            Return Me.m_LabelTextColor
        End Get
        Set(ByVal value As Color)
            Me.m_LabelTextColor = value
            Me.UpdateLabelsTextColor(Me.m_LabelTextColor)
        End Set
    End Property

    ''' Imposta il layout delle Thumb
    ''' Attivare la modalità orizzontale o verticale del layout
    ''' Column: c'è una thumb per riga. Le thumb saranno allineate in maniera verticale
    ''' Row: c'è una thumb per colonna. Le thumb saranno allineate in maniera orizzontale
    Public Property LayoutMode() As LayoutModeEnum
        Get
            Return m_layout
        End Get
        Set(ByVal value As LayoutModeEnum)
            m_layout = value
            AutoUpdate()
        End Set
    End Property

    ''' Ritorna o imposta il numero di thumb per riga
    Public Property ThumbsPerRow() As Integer
        Get
            Return m_thumbsPerRow
        End Get
        Set(ByVal value As Integer)
            m_thumbsPerRow = value
            Me.AutoUpdate()
        End Set
    End Property

    ''' Ritorna o imposta il numero di thumb per colonna
    Public Property ThumbsPerColumn() As Integer
        Get
            Return Me.m_thumbsPerColumn
        End Get
        Set(ByVal value As Integer)
            Me.m_thumbsPerColumn = value
            Me.AutoUpdate()
        End Set
    End Property

    ''' Attiva o disattiva la visualizzazione dell'etichetta
    Public Property ShowLabels() As Boolean
        Get
            Return m_ShowLabels
        End Get
        Set(ByVal value As Boolean)
            fnShowLabels(value)
        End Set
    End Property

    ''' Imposta il font dell'etichetta
    Public Property LabelFont() As Font
        Get
            Return Me.m_LabelFont
        End Get
        Set(ByVal value As Font)
            Me.m_LabelFont = value
            Me.labelHeight = Me.m_LabelFont.Height
            ' Existing labels get the font only at the next ArrangeThumbs. With labels hidden no
            ' arrange runs here, so the flag waits.
            updateFonts = True
            Me.m_ThumbTotalSpaceH = Me.m_ThumbSpaceHeight + IIf(Me.m_ShowLabels, Me.labelHeight, 0)
            If Me.m_ShowLabels Then AutoUpdate()
        End Set
    End Property

#End Region

    ''' Inserisce un'immagine (come miniatura) nel controllo
    Public Sub AddImage(ByVal imgImage As Image, ByVal Text As String, _
                        ByVal strTag As String)

        Dim myThumb As New cThumbnail
        With myThumb
            .MaxThumbnailHeight = Me.m_ThumbMaxHeight
            .MaxThumbnailWidth = Me.m_ThumbMaxWidth
            ' Keeps its own copy, cloned or scaled down to 256, which is disposed on removal or
            ' ClearAll. A Nothing image throws here, before anything is added.
            Dim myimg As Image = ResizeImage(imgImage)
            .GenerateThumbnail(myimg)
            ' AddThumb runs before the new panel joins pnlThumbs, so its position is taken from
            ' the current last panel.
            Dim newPanel As Panel = Me.AddThumb(.ThumbnailImage)
            newPanel.Tag = strTag
            Dim newLabel As Label = Me.AddLabel(Text, newPanel)
            pnlThumbs.Add(newPanel)
            lblLabels.Add(newLabel)
            imgThumbs.Add(myimg)
            ' This needs the new panel and label already in the lists; m_thumbsNr still holds the
            ' new index here.
            MoveLabel(m_thumbsNr)
            pnlMain.Controls.Add(newPanel)
            pnlMain.Controls.Add(newLabel)
            m_thumbsNr += 1
        End With
    End Sub


    ''' rimuove una thumb dal controllo
    Public Sub RemoveThumbnail(ByVal thumb As Control)
        ' Only a thumb panel, as passed by the click events, is found; any other control is
        ' ignored.
        Dim Idx As Integer = pnlThumbs.IndexOf(thumb)
        If Idx >= 0 Then
            pnlMain.SuspendLayout()
            pnlMain.Controls.Remove(lblLabels(Idx))
            pnlMain.Controls.Remove(pnlThumbs(Idx))
            lblLabels.RemoveAt(Idx)
            pnlThumbs.RemoveAt(Idx)
            If Idx < imgThumbs.Count Then
                imgThumbs(Idx).Dispose()
                imgThumbs.RemoveAt(Idx)
            End If
            m_thumbsNr -= 1
            ' ArrangeThumbs is called directly, so the thumbs are laid out again even between
            ' BeginUpdate and EndUpdate.
            Me.ArrangeThumbs()
            pnlMain.ResumeLayout()
        End If
    End Sub

    ''' Rimuove tutte le thumb nel controllo
    Public Sub ClearAll()
        ' Any error is skipped and the next line runs. Dispose calls this before disposing
        ' components.
        On Error Resume Next
        pnlMain.SuspendLayout()
        For Each pnl As Panel In pnlThumbs
            pnlMain.Controls.Remove(pnl)
        Next
        For Each lbl As Label In lblLabels
            pnlMain.Controls.Remove(lbl)
        Next
        ' Walks backwards so RemoveAt does not shift the items still to visit.
        For I As Integer = imgThumbs.Count - 1 To 0 Step -1
            imgThumbs(I).Dispose()
            imgThumbs.RemoveAt(I)
        Next
        pnlThumbs.Clear()
        lblLabels.Clear()
        m_thumbsNr = 0
        pnlMain.ResumeLayout()
    End Sub

    Public ReadOnly Property Updating() As Boolean
        Get
            Return _updating
        End Get
    End Property

    ''' <summary>
    ''' Calls are not counted: one EndUpdate ends any number of BeginUpdate calls.
    ''' </summary>
    Public Sub BeginUpdate()
        _updating = True
    End Sub

    Public Sub EndUpdate()
        _updating = False
        AutoUpdate()
    End Sub

    Private Function AddThumb(ByRef imgImage As Image) As Panel
        Dim newPanel As New Panel

        With newPanel
            .BackColor = m_ThumbBackColor
            .BorderStyle = Windows.Forms.BorderStyle.FixedSingle
            ' For the first thumb m_thumbsNr is 0, so -1 yields the start point (spacing,
            ' spacing).
            Dim pp As Point = GetRelativePosition(m_thumbsNr - 1)
            newPanel.SetBounds(pp.X, pp.Y, m_ThumbMaxWidth, m_ThumbMaxHeight)
            .BackgroundImageLayout = ImageLayout.Center
            .BackgroundImage = imgImage
            .Visible = True
        End With

        AddHandler newPanel.MouseClick, AddressOf Me.MouseSingleClicked
        AddHandler newPanel.MouseDoubleClick, AddressOf Me.MouseDoubleClicked

        Return newPanel

    End Function

    Private Function AddLabel(ByVal Text As String, ByVal pnlThumb As Panel) As Label

        Dim newLabel As New Label

        With newLabel
            .ForeColor = m_LabelTextColor
            .Text = Text
            .TextAlign = ContentAlignment.MiddleCenter
            .AutoEllipsis = True
            .Font = Me.m_LabelFont
        End With

        Return newLabel

    End Function

    Public Sub SetLabel(ByVal thumb As Control, ByVal text As String)
        Dim Idx As Integer = Me.pnlThumbs.IndexOf(thumb)
        If Idx >= 0 Then
            lblLabels(Idx).Text = text
        End If
    End Sub


    ''' <summary>
    ''' thumbNr is the index of the previous panel, and the result is where the following one goes.
    ''' It is worked out from that panel's current bounds, so panels must be placed in index order.
    ''' </summary>
    Private Function GetRelativePosition(ByVal thumbNr As Integer) As Point

        '
        ' Restituisce la posizione della prossima miniatura confrontandola
        ' con quella precedente.
        '
        If thumbNr < 0 Then
            Dim xx As Integer = m_ThumbSpaceWidth
            Dim yy As Integer = m_ThumbSpaceHeight
            Return New Point(xx, yy)
        Else
            Dim lastPnl As Panel = pnlThumbs(thumbNr)
            Dim xx As Integer
            Dim yy As Integer
            '
            ' Se la proprietà layout è LayoutModeEnum.Column restituisce per la prossima thumb
            ' una posizione a destra della precedente
            '
            ' None flows like Column with no per-row count: it wraps only at the panel's width.
            If m_layout <> LayoutModeEnum.Row Then
                xx = lastPnl.Right + m_ThumbSpaceWidth
                yy = lastPnl.Top
                ' Column fills left to right. It wraps when ThumbsPerRow is 0 and the next thumb
                ' would overrun pnlMain, or else after every ThumbsPerRow thumbs. Example:
                ' ThumbsPerRow 3 wraps after indexes 2, 5 and 8.
                If ((m_thumbsPerRow = 0 OrElse m_layout = LayoutModeEnum.None) AndAlso pnlMain.Width < xx + m_ThumbMaxWidth) _
                    OrElse _
                    (m_thumbsPerRow > 0 AndAlso m_layout = LayoutModeEnum.Column AndAlso ((thumbNr + 1) Mod m_thumbsPerRow = 0)) Then
                    xx = m_ThumbSpaceWidth
                    ' The new row starts under the previous panel, leaving room for its label.
                    yy = lastPnl.Bottom + Me.m_ThumbTotalSpaceH
                End If
            Else
                xx = lastPnl.Left
                yy = lastPnl.Bottom + Me.m_ThumbTotalSpaceH
                ' Row mirrors this top to bottom, using ThumbsPerColumn and opening a new column
                ' to the right.
                If (m_thumbsPerColumn = 0 AndAlso pnlMain.Height < yy + m_ThumbMaxHeight) _
                    OrElse _
                    (m_thumbsPerColumn > 0 AndAlso ((thumbNr + 1) Mod m_thumbsPerColumn = 0)) Then
                    xx = lastPnl.Right + m_ThumbSpaceWidth
                    yy = m_ThumbSpaceHeight
                End If
            End If
            Return New Point(xx, yy)

        End If

    End Function

    Private Sub AutoUpdate()
        If Not Me._updating Then
            Me.ArrangeThumbs()
        End If
    End Sub

    Private Sub UpdateLabelsFonts()
        For I As Integer = 0 To lblLabels.Count - 1
            lblLabels(I).Font = Me.m_LabelFont
        Next
        updateFonts = False
    End Sub


    ''' Mostra/Nasconde l'etichetta della miniatura
    Private Sub fnShowLabels(ByVal Value As Boolean)

        If Value = m_ShowLabels Then Exit Sub
        m_ShowLabels = Value
        m_ThumbTotalSpaceH = m_ThumbSpaceHeight + IIf(m_ShowLabels, labelHeight, 0)
        AutoUpdate()

    End Sub

    Private Sub UpdateThumbsBackColor(ByVal col As Color)
        pnlMain.SuspendLayout()
        For I As Integer = 0 To pnlThumbs.Count - 1
            pnlThumbs(I).BackColor = col
        Next
        pnlMain.ResumeLayout()
    End Sub

    Private Sub UpdateLabelsTextColor(ByVal col As Color)
        pnlMain.SuspendLayout()
        For I As Integer = 0 To lblLabels.Count - 1
            lblLabels(I).ForeColor = col
        Next
        pnlMain.ResumeLayout()
    End Sub

    Private Sub ArrangeThumbs()

        '
        ' Controlla che non ci siano miniatura.
        ' Controlla che il pannello non sia troppo piccolo
        '
        If pnlThumbs.Count = 0 Then Return
        ' If pnlMain is too small for even one thumb, the current layout is left untouched.
        If pnlMain.Width < m_ThumbSpaceWidth + m_ThumbMaxWidth Then Return
        If pnlMain.Height < m_ThumbTotalSpaceH + m_ThumbMaxHeight Then Return
        '
        ' Una volta che il layout è aggiornato, il metodo notifica alla finestra di renderizzare
        ' nuovamente i loro componenti: sposta automaticamente le miniature in modo da renderle
        ' visibli al momento dell'aggiornamento del layout.
        ' Questo comportamento dovrebbe, teoricamente, essere gestito automaticamente dall'oggetto.
        '
        pnlMain.SuspendLayout()
        ' Child locations of a scrolling panel are relative to the scrolled view. Scrolling back
        ' to the origin first keeps the computed positions absolute.
        pnlMain.AutoScrollPosition = New Point(0, 0)
        '
        ' Prima di aggiornare il layout, stabilisce la posizione della prima miniatura
        ' nel pannello
        '
        pnlThumbs(0).Location = GetRelativePosition(-1)
        '
        ' Centra la prima thumb nel controllo
        ' Inoltre, aggiorna i font se richiesto
        '
        If updateFonts Then UpdateLabelsFonts()
        MoveLabel(0)
        For I As Integer = 0 To pnlThumbs.Count - 1
            '
            ' Se la thum è troppo grande, ridimensionala
            '
            If pnlThumbs(I).Width <> m_ThumbMaxWidth OrElse _
                pnlThumbs(I).Height <> m_ThumbMaxHeight Then
                ' The panel is resized before the next one is placed, since that position uses
                ' this panel's Right and Bottom.
                Me.ResizeThumb(I)
            End If
            '
            ' Sposta la thumb nella sua nuova posizione
            ' Per tutte le miniature tranne la prima
            ' 
            If I > 0 Then
                pnlThumbs(I).Location = GetRelativePosition(I - 1)
            End If
            '
            ' Sposta l'etichetta
            '
            MoveLabel(I)
        Next
        pnlMain.ResumeLayout()
    End Sub


    ''' Ridimensiona una miniatura
    Private Sub ResizeThumb(ByVal i As Integer)
        ' Any failing line is skipped, for example when a panel has no background image to
        ' dispose.
        On Error Resume Next
        pnlThumbs(i).Width = m_ThumbMaxWidth
        pnlThumbs(i).Height = m_ThumbMaxHeight
        '
        ' Crea l'immagine ridotta e la sostituisce con quella esistente
        '
        Dim myThumb As New cThumbnail
        With myThumb
            .MaxThumbnailHeight = Me.m_ThumbMaxHeight
            .MaxThumbnailWidth = Me.m_ThumbMaxWidth
            ' Regenerates from the stored copy in imgThumbs, not from the caller's original.
            .GenerateThumbnail(Me.imgThumbs(i))
            ' The old thumbnail was created for this panel alone, so it is disposed before being
            ' replaced.
            pnlThumbs(i).BackgroundImage.Dispose()
            pnlThumbs(i).BackgroundImage = Nothing
            pnlThumbs(i).BackgroundImage = .ThumbnailImage
        End With

    End Sub

    Private Sub MoveLabel(ByVal index As Integer)

        ' Hidden labels are still positioned under their panel.
        lblLabels(index).Visible = m_ShowLabels
        With pnlThumbs(index)
            lblLabels(index).SetBounds(.Left, .Bottom, .Width, labelHeight)
        End With

    End Sub

    Private Sub MouseSingleClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If pnlThumbs.Contains(sender) Then
            ' A right click with no PopupMenu set falls through to Thumbnail_SingleClicked.
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso mnuPopup IsNot Nothing Then
                ' Menu item handlers can read PopupMenuParent to tell which thumb was right
                ' clicked.
                m_PopupMenuParent = sender
                mnuPopup.Show(sender, e.Location)
            Else
                ' The first click of a double click also arrives here, so handlers see
                ' Thumbnail_SingleClicked before Thumbnail_DoubleClicked.
                RaiseEvent Thumbnail_SingleClicked(sender, e)
            End If
        End If
    End Sub

    Private Sub MouseDoubleClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If pnlThumbs.Contains(sender) Then
            RaiseEvent Thumbnail_DoubleClicked(sender, e)
        End If
    End Sub

    Private Sub ctrlResize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Runs on every resize of the control, even between BeginUpdate and EndUpdate.
        ArrangeThumbs()
    End Sub

    '
    'serve per salvare immagini piccole in memoria e non intasarla
    '
    Private Function ResizeImage(ByVal img As Image) As Image

        ' Images within 256 by 256 are cloned unchanged; larger ones are scaled so the longer side
        ' is 256.
        If img.Width <= StoredImgW AndAlso img.Height <= StoredImgH Then
            Return CType(img.Clone, Image)
        End If

        Dim newImg As Bitmap
        Dim g As Graphics
        If (img.Width / img.Height) >= 1 Then
            Dim ww As Integer = StoredImgW
            ' Example: 1024 by 768 becomes 256 by 192. Square images take this branch.
            Dim hh As Integer = (StoredImgW / img.Width) * img.Height
            newImg = New Bitmap(ww, hh)
            g = g.FromImage(newImg)
            g.Clear(Color.White)
            g.DrawImage(img, 0, 0, ww, hh)
            g.Dispose()
        Else
            ' Example: 600 wide and 1200 high becomes 128 by 256.
            Dim ww As Integer = (StoredImgH * img.Width) / img.Height
            Dim hh As Integer = StoredImgH
            newImg = New Bitmap(ww, hh)
            g = g.FromImage(newImg)
            g.Clear(Color.White)
            g.DrawImage(img, 0, 0, ww, hh)
            g.Dispose()
        End If
        Return newImg
    End Function

End Class
