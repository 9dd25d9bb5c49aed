Imports System.Drawing.Imaging
Imports System.Reflection
Imports RenlaVik

' Mono's WinForms and libgdiplus corrupt the heap (in their pango text measuring) when forms are
' made on two threads at once, so xunit must not run the test classes on parallel threads.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class EditTests
    Implements IDisposable

    ''' <summary>
    ''' xunit makes a new instance for each test, so each test gets its own folder, which Dispose
    ''' removes when the test ends.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "ed" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>A file of one colour, and the editor shown on it.</summary>
    Private Function OpenEditor(name As String, fmt As ImageFormat, c As Color) As frmEdit
        Dim p As String = Path.Combine(dir, name)
        ' A 120 x 80 picture of one colour, so any pixel read later shows what was done to the
        ' whole image.
        Using b As New Bitmap(120, 80)
            Graphics.FromImage(b).Clear(c)
            b.Save(p, fmt)
        End Using
        ' Show, unlike ShowDialog, returns at once, so the test can go on to click the form's
        ' buttons.
        Dim f As New frmEdit(New ImgSourceLib.ImgSource(), New ImgSourceLib.ImgEffects(), p, Nothing)
        f.Show()
        Return f
    End Function

    Private Shared Function Load(p As String) As Bitmap
        ' Reading the bytes first leaves the file unlocked, which a Bitmap made from the path
        ' would not. The MemoryStream stays open for the bitmap's whole life.
        Return New Bitmap(New MemoryStream(File.ReadAllBytes(p)))
    End Function

    ''' <summary>Does act to the next modal dialog of type T once it is open.</summary>
    Private Shared Sub Answer(Of T As Form)(act As Action(Of T))
        ' Ticks every 100 ms, also while a modal dialog runs its own message loop. Answer must be
        ' called before the click that opens the dialog, because that click blocks until the
        ' dialog closes.
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                Dim d As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Modal)
                                ' Stopping the timer before act means only the first matching
                                ' dialog is answered. With T = Form, any modal form matches.
                                If d IsNot Nothing Then tm.Stop() : act(d)
                            End Sub
        tm.Start()
    End Sub

    <Fact>
    Public Sub AppliedEffectIsSaved()
        Using f As frmEdit = OpenEditor("a.png", ImageFormat.Png, Color.FromArgb(200, 50, 10))
            f.lstEffects.SelectedItem = "Invert Image"
            f.btnApply.PerformClick()
            f.btnSave.PerformClick()
            Assert.True(f.ImageSaved)
            ' Inverting subtracts each channel from 255: (200, 50, 10) becomes (55, 205, 245),
            ' read here at the centre of the 120 x 80 picture.
            Assert.Equal(Color.FromArgb(55, 205, 245), Load(Path.Combine(dir, "a.png")).GetPixel(60, 40))
        End Using
    End Sub

    <Fact>
    Public Sub JpegIsSavedAtTheChosenQuality()
        Using f As frmEdit = OpenEditor("a.jpg", ImageFormat.Jpeg, Color.Gray)
            Answer(Of frmJPEGQuality)(Sub(q)
                                          q.nudQuality.Value = 20
                                          q.btnOK.PerformClick()
                                      End Sub)
            f.btnSave.PerformClick()
            ' The first luminance quantizer of the standard table at quality 20: 16 * 250 / 100.
            Dim data As Byte() = File.ReadAllBytes(Path.Combine(dir, "a.jpg"))
            Dim i As Integer = 0
            ' Scans for the FF DB marker of the first quantization table. If no marker is found,
            ' the index runs past the end and the test fails with an exception. Two length bytes
            ' and one precision-and-table byte follow the marker, so i + 5 is the table's first
            ' value.
            While Not (data(i) = &HFF AndAlso data(i + 1) = &HDB)
                i += 1
            End While
            ' The 250 is the scale for quality 20, that is 5000 / 20, in the common IJG quality
            ' formula.
            Assert.Equal(40, CInt(data(i + 5)))
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsWritesACopyAndNamesIt()
        Dim copy As String = Path.Combine(dir, "copy.png")
        Using f As frmEdit = OpenEditor("a.png", ImageFormat.Png, Color.Red)
            Answer(Of Form)(Sub(d)
                                ' Types the full path into the first editable combo box of
                                ' whatever modal form opens, then clicks that form's accept
                                ' button.
                                d.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = copy
                                CType(d.AcceptButton, Button).PerformClick()
                            End Sub)
            f.btnSaveAs.PerformClick()
            Assert.Equal(copy, f.ImageSavedPath)
            Assert.Equal(Color.FromArgb(255, 0, 0), Load(copy).GetPixel(1, 1))
        End Using
    End Sub

    <Fact>
    Public Sub EmbedProfileBoxIsClearOfTheButtons()
        Using q As New frmJPEGQuality()
            ' The check box's place only matters once the profile option has been shown.
            q.ShowProfileOption()
            Assert.False(q.chkEmbedProfile.Bounds.IntersectsWith(q.btnOK.Bounds))
        End Using
    End Sub

    ' The pixels of the top-left 80x40 that are dark enough to be text.
    Private Shared Function DarkPixels(ByVal b As Bitmap) As Integer
        Dim dark As Integer = 0
        ' Counts the pixels with a red channel under 100 among 80 x 40 = 3200. On a white ground
        ' only drawn pixels count, and more than 100 are expected.
        For x As Integer = 0 To 79
            For y As Integer = 0 To 39
                If b.GetPixel(x, y).R < 100 Then dark += 1
            Next
        Next
        Return dark
    End Function

    <Fact>
    Public Sub TextToolTextIsInTheSavedImage()
        Using f As frmEdit = OpenEditor("t.png", ImageFormat.Png, Color.White)
            f.lstEffects.SelectedItem = "Text"
            f.ctlText.TextFont = New Font(FontFamily.GenericSansSerif, 24, FontStyle.Bold)
            f.ctlText.TextColor = Color.Black
            f.ctlText.Text = "HH"
            f.btnApply.PerformClick()
            f.btnSave.PerformClick()
            Dim b As Bitmap = Load(Path.Combine(dir, "t.png"))
            Dim dark As Integer = DarkPixels(b)
            Assert.True(dark > 100, dark.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub TextToolPanelPaintsItsTextOnTheGivenGraphics()
        Using t As New ctlTextTool(), b As New Bitmap(t.pnlText.Width, t.pnlText.Height)
            t.TextFont = New Font(FontFamily.GenericSansSerif, 24, FontStyle.Bold)
            t.Text = "HH"
            ' DrawToBitmap renders the panel, through its own painting, into b at the given
            ' rectangle.
            Graphics.FromImage(b).Clear(Color.White)
            t.pnlText.DrawToBitmap(b, New Rectangle(0, 0, b.Width, b.Height))
            Dim dark As Integer = DarkPixels(b)
            Assert.True(dark > 100, dark.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub TextToolClickBelowAnEmptyFirstLinePlacesTheCaretOnTheClickedLine()
        Using t As New ctlTextTool()
            t.Text = Environment.NewLine & "abc" & Environment.NewLine & "def"
            ' One and a half line heights down lands on the second line, "abc", below the empty
            ' first line.
            Dim y As Integer = CInt(t.TextFont.GetHeight() * 1.5)
            ' The handler is called directly, with a Nothing sender and a left click at x 0.
            GetType(ctlTextTool).GetMethod("pnlText_MouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(t, {Nothing, New MouseEventArgs(MouseButtons.Left, 1, 0, y, 0)})
            ' The caret should stand at the start of "abc", just after the first line break. That
            ' break is two characters long on Windows and one on Unix.
            Assert.Equal(Environment.NewLine.Length, t.txtText.SelectionStart)
        End Using
    End Sub

End Class
