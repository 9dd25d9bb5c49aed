' Draws the text of an embedded TextBox onto a panel with anti-aliased GDI+ text, while the
' TextBox keeps the editing, focus and selection state. A timer compares the TextBox selection
' with the one it last drew, and shows selection highlights and a two-pixel caret by inverting
' screen rectangles, so drawing the same rectangle twice erases it. The Prev* and Cursor* fields
' record what is inverted right now, so each inversion can later be undone with the same geometry.
' Mouse events on the panel map points back to character indexes to set the TextBox selection.
' Repaints, property changes and focus loss reset that recorded state.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Public Class ctlTextTool
    ''' <summary>
    ''' True while the caret rectangle is inverted on screen, so the next inversion at
    ''' CursorX/CursorY erases it.
    ''' </summary>
    Private CursorVisible As Boolean = False
    ''' <summary>
    ''' Start and length of the selection highlight now inverted on screen; PrevLen 0 means no
    ''' highlight is drawn.
    ''' </summary>
    Private PrevLen As Integer = 0
    Private PrevSel As Integer = 0
    ''' <summary>
    ''' Text as of the last TextChanged; the timer only updates highlights while the text still
    ''' equals it.
    ''' </summary>
    Private PrevText As String = ""
    ''' <summary>
    ''' Alignment used when the current highlight was drawn, so erasing it recomputes the same
    ''' rectangles.
    ''' </summary>
    Private PrevAlign As HorizontalAlignment
    ''' <summary>
    ''' Height of one line in the current font, set by TextFont; it is the caret height and the line
    ''' step in DrawText.
    ''' </summary>
    Private CharHeight As Single
    ''' <summary>
    ''' -1 means no caret position is recorded, so no old caret is erased before the next one is
    ''' drawn.
    ''' </summary>
    Private CursorX As Integer = -1
    Private CursorY As Integer = -1
    ''' <summary>
    ''' Counts timer ticks; the caret is only updated when it wraps to 0, every fifth tick.
    ''' </summary>
    Private trmCursorCycle As Integer = 0
    ''' <summary>
    ''' Lines are split on this separator, both for drawing and for mapping indexes to positions.
    ''' </summary>
    Private kNewLine As String = Environment.NewLine

    ''' <summary>
    ''' MouseDrag is set between MouseDown and MouseUp on the panel; dragStart is the index under
    ''' the press, dragEnd the latest index under the pointer.
    ''' </summary>
    Private MouseDrag As Boolean = False
    Private dragStart, dragEnd As Integer

    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Public Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Int32, _
                            ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Object
    End Function
    ''' <summary>
    ''' Forwarded to the panel so the image shows behind the drawn text.
    ''' </summary>
    Public Overrides Property BackgroundImage() As Image
        Get
            Return pnlText.BackgroundImage
        End Get
        Set(ByVal value As Image)
            pnlText.BackgroundImage = value
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return txtText.ForeColor
        End Get
        Set(ByVal value As Color)
            txtText.ForeColor = value
            ' Redraw only at run time and when shown, since redrawing inverts screen pixels.
            If Me.DesignMode = False AndAlso Me.Visible Then
                RedrawAll()
            End If
        End Set
    End Property
    Public Property TextFont() As Font
        Get
            Return txtText.Font
        End Get
        Set(ByVal value As Font)
            txtText.Font = value
            ' CharHeight follows the new font, so caret height and line spacing match it.
            Dim gr As Graphics = txtText.CreateGraphics
            CharHeight = txtText.Font.GetHeight(gr)
            gr.Dispose()
            If Me.DesignMode = False AndAlso Me.Visible Then
                RedrawAll()
            End If
        End Set
    End Property
    Public Property TextAlignment() As HorizontalAlignment
        Get
            Return txtText.TextAlign
        End Get
        Set(ByVal value As HorizontalAlignment)
            txtText.TextAlign = value
            If Me.DesignMode = False AndAlso Me.Visible Then
                RedrawAll()
            End If
        End Set
    End Property


    Public Sub New()

        InitializeComponent()

        ' Assigning the designer font back through the property computes CharHeight at startup.
        TextFont = txtText.Font
    End Sub
    Private Sub pnlText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pnlText.Click
        txtText.Focus()
    End Sub
    Private Sub txtText_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtText.TextChanged
        On Error Resume Next
        ' The repaint below wipes all inverted rectangles, so the state is reset to nothing drawn
        ' before it happens.
        CursorVisible = False
        PrevLen = 0
        PrevText = txtText.Text
        pnlText.Invalidate()
    End Sub
    Private Sub tmrCursor_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrCursor.Tick
        On Error Resume Next
        If Me.DesignMode Then Exit Sub
        If Not Me.Visible Then Exit Sub
        If Not txtText.Focused Then Exit Sub

        With txtText
            Dim gr As Graphics = txtText.CreateGraphics
            gr.TextRenderingHint = TextRenderingHint.AntiAlias

            ' With a selection, the caret is hidden and the highlight is kept in step with the
            ' selection; without one, the caret blinks.
            If .SelectionLength > 0 Then
               
                If .Text = PrevText AndAlso .Visible Then
                    ' Hide the caret by inverting its rectangle a second time.
                    If CursorVisible Then
                        CursorVisible = False
                        If CursorX >= 0 Then
                            FillReversibleRectangle(CursorX, CursorY, 2, CharHeight)
                        End If
                    End If
                    ' Erase the old highlight only when the selection moved, by inverting it again
                    ' with the alignment it was drawn with.
                    If PrevLen > 0 And (PrevSel <> .SelectionStart Or PrevLen <> .SelectionLength) Then
                        PrintSelection(PrevSel, PrevLen, gr, PrevAlign)
                    End If
                    If PrevSel <> .SelectionStart Or PrevLen <> .SelectionLength Then
                        PrevSel = .SelectionStart
                        PrevLen = .SelectionLength
                        ' The Graphics is released on this early exit as well.
                        If PrevLen = 0 Then gr.Dispose() : Exit Sub
                        PrevAlign = .TextAlign
                        PrintSelection(PrevSel, PrevLen, gr, PrevAlign)
                    End If
                End If

            Else

                ' Only every fifth tick goes on, so one blink lasts five timer intervals.
                trmCursorCycle = (trmCursorCycle + 1) Mod 5
                If trmCursorCycle <> 0 Then gr.Dispose() : Exit Sub
                ' The selection collapsed, so its leftover highlight is erased first.
                If PrevLen <> 0 Then
                    PrintSelection(PrevSel, PrevLen, gr, PrevAlign)
                    PrevLen = 0
                End If

                Dim NewLineIndx As Integer
                Dim NewLineY As Integer = 0
                Dim NewLineX As Integer = 0
                Dim ToMeasure As String = .Text.Substring(0, .SelectionStart)
                Dim LastLineY As Single
                Dim LastLineWidth As Integer

                ' The caret's top is the height of the text before the caret minus one line: with
                ' the caret on the third line the height is about 3 * CharHeight, giving Y = 2 *
                ' CharHeight. Clamped to 0 for an empty prefix.
                LastLineY = MeasureStringHeight(gr, ToMeasure, TextFont)
                NewLineY = CInt(LastLineY - CharHeight)
                If NewLineY < 0 Then NewLineY = 0
                ' X is the width from the start of the caret's line up to the caret; the whole
                ' line's width is measured too for the alignment offset.
                NewLineIndx = ToMeasure.LastIndexOf(kNewLine)
                If NewLineIndx >= 0 Then
                    ToMeasure = ToMeasure.Substring(NewLineIndx + kNewLine.Length)
                End If
                If NewLineIndx < 0 Then
                    NewLineIndx = 0
                Else
                    NewLineIndx += kNewLine.Length
                End If
                Dim NextLineIndx As Integer = .Text.IndexOf(kNewLine, NewLineIndx)
                If NextLineIndx < 0 Then NextLineIndx = .Text.Length
                Dim ToMeasureWithNextLine As String = .Text.Substring(NewLineIndx, _
                                                                      NextLineIndx - NewLineIndx)
                NewLineX = CInt(MeasureStringWidth(gr, ToMeasure, TextFont))
                LastLineWidth = CInt(MeasureStringWidth(gr, ToMeasureWithNextLine, TextFont))
                If .TextAlign = HorizontalAlignment.Center Then
                    NewLineX = CInt((pnlText.Width - LastLineWidth) / 2 + NewLineX)
                ElseIf .TextAlign = HorizontalAlignment.Right Then
                    NewLineX += pnlText.Width - LastLineWidth
                End If
                ' A moved caret erases the old one if shown and becomes visible; an unmoved caret
                ' toggles, and the inversion below then draws or erases it.
                If CursorX <> NewLineX Or CursorY <> NewLineY Then
                    If CursorVisible AndAlso CursorX >= 0 Then
                        FillReversibleRectangle(CursorX, CursorY, 2, CharHeight)
                    End If
                    CursorVisible = True
                    Console.WriteLine(CursorVisible)
                Else
                    CursorVisible = Not CursorVisible
                    Console.WriteLine(CursorVisible)
                End If
                CursorX = NewLineX
                CursorY = NewLineY
                ' This single inversion either shows the caret or, after the toggle to hidden,
                ' erases it.
                FillReversibleRectangle(CursorX, CursorY, 2, CharHeight)
            End If
            gr.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' A repaint overwrites every inverted rectangle, which is why TextChanged and RedrawAll mark
    ''' the caret and highlight as not drawn.
    ''' </summary>
    Private Sub pnlText_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pnlText.Paint
        Dim gr As Graphics = e.Graphics
        gr.TextRenderingHint = TextRenderingHint.AntiAlias
        gr.FillRectangle(Brushes.Transparent, New Rectangle(0, 0, txtText.Width, txtText.Height))
        DrawText(gr, 0, 0)
    End Sub
    Public Overloads Sub DrawText(ByVal gr As Graphics, ByVal X As Integer, ByVal Y As Integer, _
                        ByVal W As Integer)
        Dim sf As StringFormat = StringFormat.GenericTypographic
        If txtText.TextAlign = HorizontalAlignment.Left Then
            sf.Alignment = StringAlignment.Near
        ElseIf txtText.TextAlign = HorizontalAlignment.Center Then
            sf.Alignment = StringAlignment.Center
        Else
            sf.Alignment = StringAlignment.Far
        End If

        ' This local is the height of the whole text and only sets each line's box height; the
        ' line step uses the field through Me.
        Dim CharHeight As Single = MeasureStringHeight(gr, txtText.Text, TextFont)
        Dim Lines() As String = Split(txtText.Text, kNewLine)
        For I As Integer = 0 To Lines.Length - 1
            sf.FormatFlags = StringFormatFlags.NoWrap
            gr.DrawString(Lines(I), TextFont, New SolidBrush(TextColor), _
                New Rectangle(X, CInt(Y + I * Me.CharHeight), W, CInt(CharHeight)), sf)
        Next
        gr.Flush()
    End Sub
    Private Overloads Sub DrawText(ByVal gr As Graphics, ByVal X As Integer, ByVal Y As Integer)
        DrawText(gr, X, Y, txtText.Width)
    End Sub
    ''' <summary>
    ''' Highlights the current TextBox selection without recording it in PrevSel/PrevLen.
    ''' </summary>
    Private Sub PrintCurSelection()
        If txtText.SelectionLength > 0 Then
            Dim gr As Graphics = pnlText.CreateGraphics
            PrintSelection(txtText.SelectionStart, txtText.SelectionLength, gr, TextAlignment)
            gr.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Inverts one rectangle per line of the range Start..Start+Length, so a second call with the
    ''' same arguments and text restores the pixels. The top of each rectangle is the measured
    ''' height of all text above its line, and its height is the growth in height once the line is
    ''' added.
    ''' </summary>
    Private Sub PrintSelection(ByVal Start As Integer, ByVal Length As Integer, _
                               ByRef gr As Graphics, ByVal Align As HorizontalAlignment)
        On Error Resume Next
        Dim sText As String = txtText.Text
        Dim ToPrint As String = sText.Substring(Start, Length)
        Dim ToMeasure As String = sText.Substring(0, Start)
        Dim ToRemeasure As String = sText.Substring(Start)
        Dim iNewLine As Integer, LnsUp As Integer, SelWidth As Integer
        Dim SelLeft As Integer
        '#### Measure lines up ####
        With ToMeasure
            ' LnsUp becomes the height of the whole lines above the line where the selection
            ' starts.
            iNewLine = .LastIndexOf(kNewLine)
            If iNewLine >= 0 Then
                LnsUp = MeasureStringHeight(gr, .Substring(0, iNewLine), TextFont)
            Else
                LnsUp = 0
            End If
            '#### Initialize last line stuff ####
            If iNewLine = .Length - kNewLine.Length And iNewLine >= 0 Then
                SelLeft = 0
            Else
                If iNewLine >= 0 Then ToMeasure = .Substring(iNewLine + kNewLine.Length)
                ' SelLeft is the width of the start line's text before Start.
                SelLeft = MeasureStringWidth(gr, ToMeasure, TextFont)
                If iNewLine < 0 Then
                    iNewLine = 0
                Else
                    iNewLine += kNewLine.Length
                End If
                Dim NextNewLine As Integer = sText.IndexOf(kNewLine, iNewLine + 1)
                ' ToMeasure becomes the text up to the end of this line, so the heights measured
                ' below count the lines above it too.
                If NextNewLine < 0 Then
                    SelWidth = MeasureStringWidth(gr, sText.Substring(iNewLine), TextFont)
                    ToMeasure = sText
                Else
                    SelWidth = MeasureStringWidth(gr, sText.Substring(iNewLine, _
                                NextNewLine - iNewLine), TextFont)
                    ToMeasure = sText.Substring(0, NextNewLine)
                End If
            End If
        End With
        '#### Measure and print selection lines ####
        While ToPrint <> ""
            iNewLine = ToPrint.IndexOf(kNewLine)
            If iNewLine < 0 Then iNewLine = ToPrint.Length
            Dim DrawString As String = ToPrint.Substring(0, iNewLine)
            ToMeasure &= DrawString
            Dim LnsUpAfter As Integer = MeasureStringHeight(gr, ToMeasure, TextFont)
            SelWidth = MeasureStringWidth(gr, DrawString, TextFont)
            Dim LineHeight As Integer = LnsUpAfter - LnsUp
            If Align = HorizontalAlignment.Center OrElse Align = HorizontalAlignment.Right Then
                iNewLine = ToRemeasure.IndexOf(kNewLine)
                If iNewLine < 0 Then iNewLine = ToRemeasure.Length
                If Align = HorizontalAlignment.Center Then
                    SelLeft += (pnlText.Width - _
                                MeasureStringWidth(gr, ToRemeasure.Substring(0, iNewLine), _
                                TextFont) - SelLeft) / 2
                ElseIf Align = HorizontalAlignment.Right Then
                    SelLeft = pnlText.Width - MeasureStringWidth(gr, ToRemeasure.Substring(0, _
                                iNewLine), TextFont)
                End If
                ' Step ToRemeasure to the next line, so later rows use their own line width.
                If iNewLine + kNewLine.Length <= ToRemeasure.Length Then _
                    ToRemeasure = ToRemeasure.Substring(iNewLine + kNewLine.Length)
            End If
            ' False draws even without focus, so txtText_Leave can erase a highlight after focus
            ' is gone.
            FillReversibleRectangle(SelLeft, LnsUp, SelWidth, LineHeight, False)
            ' Rows after the first start at the left edge before any alignment offset.
            SelWidth = 0
            SelLeft = 0
            LnsUp = LnsUpAfter
            ' A selection ending in a newline stops here instead of drawing an empty row.
            If iNewLine + kNewLine.Length < ToPrint.Length Then
                ToPrint = ToPrint.Substring(iNewLine + kNewLine.Length)
            Else
                ToPrint = ""
            End If
            ' The separator is appended so the next row's height measure includes the new line.
            ToMeasure &= kNewLine
        End While
    End Sub
    ''' <summary>
    ''' Inverts the pixels of a panel-relative rectangle in screen coordinates; inverting the same
    ''' rectangle again restores them.
    ''' </summary>
    Private Sub FillReversibleRectangle(ByVal x As Integer, ByVal y As Integer, _
                                        ByVal w As Integer, ByVal h As Integer, _
                                        Optional ByVal ShouldBeFocused As _
                                        Boolean = True)
        ' By default the caller draws only while the TextBox has focus.
        If ShouldBeFocused Then If Not txtText.Focused Then Exit Sub
        ' Rectangles outside the panel, allowing 2 pixels for the caret width, are skipped; the
        ' same geometry is skipped again on erase, so pairs stay matched.
        If x < 0 OrElse y < 0 OrElse x + w > pnlText.Width + 2 OrElse _
           y + h > pnlText.Height + 2 Then Exit Sub
        ControlPaint.FillReversibleRectangle(pnlText.RectangleToScreen(New Rectangle(x, y, w, h)), Color.Transparent)
    End Sub
    Private Function MeasureStringWidth(ByVal gr As Graphics, _
                                        ByVal text As String, ByVal fnt As Drawing.Font) As _
                                            Single
        Dim sf As StringFormat
        sf = StringFormat.GenericTypographic
        ' Trailing spaces are counted so a caret after spaces moves past them.
        sf.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
        Return gr.MeasureString(text, fnt, -1, sf).Width
    End Function
    Private Function MeasureStringHeight(ByVal gr As Graphics, _
                                         ByVal text As String, ByVal fnt As Drawing.Font) As _
                                            Single
        ' A text ending in a line feed gets a space so its empty last line counts in the height:
        ' "ab" plus a newline measures as two lines.
        If text.Length > 0 AndAlso text(text.Length - 1) = ControlChars.Lf Then text &= " "
        Dim sf As StringFormat
        sf = StringFormat.GenericTypographic
        Return gr.MeasureString(text, fnt, New PointF(0, 0), sf).Height
    End Function
    ''' <summary>
    ''' Returns the character index at a panel point, or -1 when the point is below all lines. Lines
    ''' are walked top down; DoneMeasure holds all earlier text with separators, so its length is
    ''' the index where the current line starts.
    ''' </summary>
    Private Function GetTextPositionIndex(ByVal pnt As Point) As Integer
        Dim gr As Graphics = txtText.CreateGraphics
        Dim DoneMeasure As String = ""
        Dim ToMeasure As String = txtText.Text
        Dim LnsUp As Integer = 0
        Dim NLInd As Integer, LnsUpTmp As Integer
        While ToMeasure <> ""
            NLInd = ToMeasure.IndexOf(kNewLine)
            If NLInd < 0 Then NLInd = ToMeasure.Length
            If NLInd > 0 Then
                LnsUpTmp = CInt(MeasureStringHeight(gr, DoneMeasure + _
                        IIf(LnsUp > 0, kNewLine, "") + ToMeasure.Substring(0, NLInd), _
                        TextFont))
            Else
                ' An empty line is measured with its newline, or as a space when it is the first
                ' line, so it takes up one line of height.
                LnsUpTmp = CInt(MeasureStringHeight(gr, DoneMeasure & IIf(LnsUp > 0, kNewLine, " "), TextFont))
            End If
            If LnsUp > 0 Then DoneMeasure &= kNewLine
            ' The point lies between this line's top (LnsUp) and bottom (LnsUpTmp).
            If LnsUp <= pnt.Y And LnsUpTmp >= pnt.Y Then
                Dim LineToMeasure As String = ToMeasure.Substring(0, NLInd)
                If TextAlignment = HorizontalAlignment.Left Then
                    ' Left: the longest prefix whose width is still at or left of X.
                    For I As Integer = LineToMeasure.Length To 0 Step -1
                        If MeasureStringWidth(gr, LineToMeasure.Substring(0, I), TextFont) <= pnt.X Then
                            gr.Dispose()
                            Return DoneMeasure.Length + I
                        End If
                    Next
                    gr.Dispose()
                    Return DoneMeasure.Length
                ElseIf TextAlignment = HorizontalAlignment.Center Then
                    Dim LineWidth As Integer = CInt(MeasureStringWidth(gr, LineToMeasure, TextFont))
                    For I As Integer = LineToMeasure.Length To 0 Step -1
                        ' Center: the same search, shifted by half the free width of the panel.
                        If (pnlText.Width - LineWidth) / 2 + MeasureStringWidth(gr, _
                                LineToMeasure.Substring(0, I), TextFont) <= pnt.X Then
                            gr.Dispose()
                            Return DoneMeasure.Length + I
                        End If
                    Next
                    gr.Dispose()
                    Return DoneMeasure.Length
                Else
                    Dim LineWidth As Integer = CInt(MeasureStringWidth(gr, LineToMeasure, TextFont))
                    ' Right: the first prefix whose right edge passes X, minus one; a point right
                    ' of the whole line gives the line end.
                    For I As Integer = 1 To LineToMeasure.Length
                        If pnlText.Width - LineWidth + MeasureStringWidth(gr, LineToMeasure. _
                                            Substring(0, I), TextFont) > pnt.X Then
                            gr.Dispose()
                            Return DoneMeasure.Length + I - 1
                        End If
                    Next
                    gr.Dispose()
                    Return DoneMeasure.Length + LineToMeasure.Length
                End If
            End If
            LnsUp = LnsUpTmp
            DoneMeasure &= ToMeasure.Substring(0, NLInd)
            If NLInd + kNewLine.Length <= ToMeasure.Length Then
                ToMeasure = ToMeasure.Substring(NLInd + kNewLine.Length)
            Else
                ToMeasure = ""
            End If
        End While
        gr.Dispose()
        Return -1
    End Function

    ''' <summary>
    ''' A press collapses the selection at the pressed index and starts a drag; presses below the
    ''' text are ignored.
    ''' </summary>
    Private Sub pnlText_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlText.MouseDown
        If Not MouseDrag Then
            Dim pos As Integer = GetTextPositionIndex(New Point(e.X, e.Y))
            If pos < 0 Then Exit Sub
            dragStart = pos
            txtText.SelectionLength = 0
            txtText.SelectionStart = dragStart
            MouseDrag = True
        End If
    End Sub
    Private Sub pnlText_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlText.MouseMove
        If MouseDrag Then
            Dim pos As Integer = GetTextPositionIndex(New Point(e.X, e.Y))
            If pos < 0 Then Exit Sub
            dragEnd = pos
            ' The two indexes are ordered because SelectionLength cannot be negative; equal
            ' indexes leave the selection unchanged.
            If dragStart < dragEnd Then
                txtText.SelectionStart = dragStart
                txtText.SelectionLength = dragEnd - dragStart
            ElseIf dragStart > dragEnd Then
                txtText.SelectionStart = dragEnd
                txtText.SelectionLength = dragStart - dragEnd
            End If
        End If
    End Sub
    Private Sub pnlText_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlText.MouseUp
        If MouseDrag Then MouseDrag = False
    End Sub

    Public Sub SetFocus()
        txtText.Focus()
    End Sub
    Public Sub LoseFocus()
        ' Runs the Leave handler directly to erase the drawn highlight and caret.
        txtText_Leave(Nothing, Nothing)
    End Sub
    Private Sub txtText_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtText.Leave
        If Not Me.Visible Then Exit Sub
        If PrevLen > 0 Then
            Dim gr As Graphics = txtText.CreateGraphics
            ' The highlight is drawn again with its recorded geometry to erase it.
            PrintSelection(PrevSel, PrevLen, gr, PrevAlign)
            gr.Dispose()
        End If
        PrevSel = 0 : PrevLen = 0
        If CursorVisible AndAlso CursorX >= 0 Then
            ' False because focus is already gone, which would otherwise skip the erase.
            FillReversibleRectangle(CursorX, CursorY, 2, CharHeight, False)
        End If
        ' No caret position is kept, so the next caret draw erases nothing old.
        CursorX = -1
    End Sub

    Public Overrides Property Text() As String
        Get
            Return txtText.Text
        End Get
        Set(ByVal value As String)
            ' Setting the TextBox text raises TextChanged, which resets state and repaints.
            txtText.Text = value
        End Set
    End Property

    Public Sub RedrawAll()
        ' The repaint will wipe all inversions, so nothing is recorded as drawn and the current
        ' selection is highlighted again.
        CursorVisible = False
        pnlText.Invalidate()
        PrevSel = 0
        PrevLen = 0
        PrintCurSelection()
    End Sub
End Class
