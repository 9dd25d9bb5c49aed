Imports System.IO
Imports System.Reflection

' Every test begins behind the licence check: the private Registered flag is set by reflection.
Public Class CompositePrintProTests

    ''' <summary>
    ''' Only private instance members are found. A public, shared or misspelt name makes GetField or
    ''' GetMethod return Nothing, and the helpers below then fail with NullReferenceException.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared Function Field(c As Object, name As String) As Object
        ' GetValue hands back the control's own list objects, not snapshots, so a list read before
        ' a layout click may change after it.
        Return c.GetType().GetField(name, Flags).GetValue(c)
    End Function

    Private Shared Function Invoke(c As Object, name As String, ParamArray args() As Object) As Object
        ' An exception thrown inside the invoked method reaches the test wrapped in a
        ' TargetInvocationException.
        Return c.GetType().GetMethod(name, Flags).Invoke(c, args)
    End Function

    ''' <summary>
    ''' The settings file is looked for beside the control's assembly, where the tests expect the
    ''' control to keep its settings.
    ''' </summary>
    Private Shared ReadOnly SettingsFile As String = Path.Combine(Path.GetDirectoryName(GetType(CPrintPro.Composite_Print_Pro).Assembly.Location), "print.xml")

    Private Shared Function NewControl(Optional keepSettings As Boolean = False) As CPrintPro.Composite_Print_Pro
        ' Deleting the file first makes each control start from default settings, and File.Delete
        ' does nothing when the file is absent. PrintXmlKeepsTheSettings passes True so it can
        ' read back what the previous control wrote.
        If Not keepSettings Then File.Delete(SettingsFile)
        Dim c As New CPrintPro.Composite_Print_Pro()
        c.ShowProgressWindow = False
        c.GetType().GetField("Registered", Flags).SetValue(c, True)
        ' The form is never shown. It only gives the docked control an 800 x 600 parent to fill,
        ' and lets FindForm return an owner for AcceptNextDialog.
        Dim f As New Form()
        f.Size = New Size(800, 600)
        c.Dock = DockStyle.Fill
        f.Controls.Add(c)
        Return c
    End Function

    ' A picture of w x h, filled with a colour, with a red top-left corner. It is handed out as a
    ' copy, as the program's pictures come: Mono's GDI+ crashes turning a 24bpp bitmap once drawn on.
    Private Shared Function Picture(w As Integer, h As Integer, fill As Color) As Image
        Using b As New Bitmap(w, h, Imaging.PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(b)
            g.Clear(fill)
            ' The 20 x 20 red square marks the top-left corner, so a rotation can be seen from
            ' where the square ends up.
            g.FillRectangle(Brushes.Red, 0, 0, 20, 20)
            Return CType(b.Clone(), Image)
        End Using
    End Function

    ''' <summary>
    ''' Fills(k) is the fill of Queue()(k), the colour the layout test expects at the centre of
    ''' picture k.
    ''' </summary>
    Private Shared ReadOnly Fills() As Color = {Color.Blue, Color.Green, Color.Yellow}

    Private Shared Function Queue() As List(Of Image)
        ' One landscape (600 x 400), one portrait (300 x 500) and one square picture, so each
        ' layout meets every orientation. Each call makes fresh bitmaps.
        Return New List(Of Image) From {Picture(600, 400, Fills(0)), Picture(300, 500, Fills(1)), Picture(400, 400, Fills(2))}
    End Function

    Private Shared Function Labels() As List(Of String)
        Return New List(Of String) From {"a.jpg", "b.jpg", "c.jpg"}
    End Function

    Private Shared Sub ClickLayout(c As CPrintPro.Composite_Print_Pro, text As String)
        ' Clicks every item whose text matches exactly. A name that matches nothing leaves the
        ' layout as it was, without an error.
        For Each item As ToolStripItem In c.tlbLayout.DropDownItems
            If item.Text = text Then item.PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub EveryLayoutPlacesTheQueueOnThePage()
        Using c = NewControl()
            c.Init(Queue(), Labels(), True)
            Dim pageW As Double = Field(c, "PageW"), pageH As Double = Field(c, "PageH")
            Dim names As New List(Of String)
            For Each item As ToolStripItem In c.tlbLayout.DropDownItems
                If TypeOf item Is ToolStripMenuItem Then names.Add(item.Text)
            Next
            ' At least eight layout entries must exist. Separators and other items that aren't
            ' menu items are left out of names.
            Assert.True(names.Count >= 8)
            For Each name As String In names
                ClickLayout(c, name)
                Dim pages As List(Of Image) = Field(c, "imgPages")
                Dim bounds As List(Of RectangleF) = Field(c, "imgBounds")
                Dim cells As List(Of RectangleF) = Field(c, "layBounds")
                ' Layouts whose names end in "Images" are checked through imgPageNr, which gives
                ' each picture's page, and picture k takes cell k. Other layouts repeat their
                ' cells page after page: with 2 cells, picture 2 goes to page 2 \ 2 = 1 and cell 2
                ' Mod 2 = 0.
                Dim perPage As Integer = If(name.EndsWith("Images"), 0, cells.Count)
                Assert.True(pages.Count >= 1, name)
                For k As Integer = 0 To 2
                    Dim page As Bitmap = pages(If(perPage = 0, CType(Field(c, "imgPageNr"), List(Of Integer))(k), k \ perPage))
                    ' Page bitmaps are expected at 50 pixels per page unit, rounded by CInt: a
                    ' PageW of 8.5 gives 425.
                    Assert.Equal(CInt(50 * pageW), page.Width)
                    Assert.Equal(CInt(50 * pageH), page.Height)
                    Dim cell As RectangleF = cells(If(perPage = 0, k, k Mod perPage))
                    ' The 0.001 margin lets single-precision rounding put an edge a hair past the
                    ' page.
                    Assert.True(cell.Right <= pageW + 0.001 AndAlso cell.Bottom <= pageH + 0.001, name & " cell " & k)
                    ' Samples the centre of picture k's bounds on the page that holds it.
                    Dim centre As Color = page.GetPixel(bounds(k).X + bounds(k).Width / 2, bounds(k).Y + bounds(k).Height / 2)
                    Dim fill As Color = Fills(k)
                    ' A summed channel difference under 12 lets resampling shift the colour
                    ' slightly, while blue, green and yellow stay far apart.
                    Assert.True(Math.Abs(centre.R - fill.R) + Math.Abs(centre.G - fill.G) + Math.Abs(centre.B - fill.B) < 12, name & " colour " & k)
                Next
            Next
        End Using
    End Sub

    ' Accepts the next modal dialog as soon as it shows, through its own OK button.
    Private Shared Sub AcceptNextDialog(owner As Form)
        ' A Windows Forms timer ticks on the UI thread and keeps ticking while ShowDialog runs its
        ' own message loop, so the handler can reach the dialog that the click opens. If no dialog
        ' appears, the timer goes on ticking.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   ' The owner and any form without an AcceptButton are passed
                                   ' over. Only one dialog is answered, because the timer stops
                                   ' before the click.
                                   If f IsNot owner AndAlso f.Modal AndAlso f.AcceptButton IsNot Nothing Then
                                       t.Stop()
                                       f.AcceptButton.PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    <Fact>
    Public Sub PrintToFileWritesNumberedPagesOfEachTypeAtTheDpi()
        ' A fresh folder for each run, so files from an earlier run can't be counted. The Finally
        ' block removes it with everything in it.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "cprintpro-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Using c = NewControl()
                c.Init(Queue(), Labels(), True)
                ClickLayout(c, "Full Page Images")
                ' My.Forms gives one default instance of the dialog, made on first use. The test
                ' fills in that instance's folder, file name and DPI before printing.
                Dim dlg As CPrintPro.dlgPrintToFile = CPrintPro.My.MyProject.Forms.dlgPrintToFile
                dlg.dlgFolderBr.SelectedPath = dir
                dlg.tbxFileName.Text = "page"
                dlg.nudDPI.Value = 40
                Dim pageW As Double = Field(c, "PageW")
                ' All five types go to the same folder under the same name. The count below
                ' filters by extension, so files of earlier types don't add to it.
                For Each type As String In {"jpeg", "tiff", "bmp", "png", "gif"}
                    dlg.cmbFileType.SelectedItem = type
                    ' Armed before the click, since PerformClick doesn't return until the dialog
                    ' it opens has closed.
                    AcceptNextDialog(c.FindForm())
                    c.tlbPrintToFile.PerformClick()
                    For n As Integer = 1 To 3
                        ' Expects the file names page001 to page003. Image.FromFile keeps each
                        ' file open until disposed, so Using releases it and the folder can then
                        ' be deleted.
                        Using img As Image = Image.FromFile(Path.Combine(dir, "page00" & n & "." & type))
                            ' The width is the DPI times PageW, so the test takes PageW to be in
                            ' inches: at 40 dpi a PageW of 8.5 gives 340.
                            Assert.Equal(CInt(40 * pageW), img.Width)
                        End Using
                    Next
                    Assert.Equal(3, Directory.GetFiles(dir, "*." & type).Length)
                Next
            End Using
        Finally
            Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PrintToPrinterSendsEveryPage()
        Using c = NewControl()
            c.Init(Queue(), Labels(), True)
            ClickLayout(c, "Full Page Images")
            Dim printed As Integer = 0
            ' Counts PrintPage events. Three pictures under Full Page Images should print three
            ' pages.
            AddHandler c.docPrint.PrintPage, Sub(s, e) printed += 1
            AcceptNextDialog(c.FindForm())
            c.tlbPrintToPrinter.PerformClick()
            Assert.Equal(3, printed)
        End Using
    End Sub

    <Fact>
    Public Sub PrintingAClearedQueueEnds()
        Using c = NewControl()
            c.Init(Queue(), Labels(), True)
            ' After Clear the queue is empty, yet printing is still expected to raise exactly one
            ' page and then stop.
            c.Clear()
            Dim printed As Integer = 0
            ' Stops a run that would not end by itself after 5 pages.
            AddHandler c.docPrint.PrintPage, Sub(s, e)
                                                 printed += 1
                                                 If printed = 5 Then e.HasMorePages = False
                                             End Sub
            AcceptNextDialog(c.FindForm())
            c.tlbPrintToPrinter.PerformClick()
            Assert.Equal(1, printed)
        End Using
    End Sub

    <Fact>
    Public Sub LabelsShownAfterAnInitWithoutLabels()
        Using c = NewControl()
            ' This Init overload takes no labels. Turning labels on afterwards must still leave
            ' pages built.
            c.Init(Queue(), True)
            c.tlbCheckLBL.PerformClick()
            Assert.True(c.tlbCheckLBL.Checked)
            Assert.NotEmpty(CType(Field(c, "imgPages"), List(Of Image)))
        End Using
    End Sub

    <Fact>
    Public Sub PrintXmlKeepsTheSettings()
        Try
            Using c = NewControl()
                c.Init(Queue(), Labels(), True)
                ' Each item is clicked once. The first control is disposed at End Using, before
                ' the second one reads the file that NewControl(True) keeps.
                For Each item As ToolStripItem In {c.tlbCM, c.tlbBestFit, c.tlbAutoRotateMode, c.mnuZoom50, c.LanczosToolStripMenuItem, c.tlbCheckLBL}
                    item.PerformClick()
                Next
                ClickLayout(c, "10.2x15.2 Images")
            End Using
            Using c = NewControl(True)
                For Each item As ToolStripMenuItem In {c.tlbCM, c.tlbBestFit, c.mnuZoom50, c.LanczosToolStripMenuItem}
                    Assert.True(item.Checked, item.Text)
                Next
                Assert.True(c.tlbCheckLBL.Checked)
                ' Auto-rotate is expected to read back unchecked after its click.
                Assert.False(c.tlbAutoRotateMode.Checked)
                ' Single throws unless exactly one layout is checked, so this also proves that no
                ' other layout stayed checked.
                Dim checkedItem = c.tlbLayout.DropDownItems.OfType(Of ToolStripMenuItem)().Single(Function(i) i.Checked)
                Assert.Equal("10.2x15.2 Images", checkedItem.Text)
            End Using
        Finally
            ' Removes the file even when an assert fails, so later tests don't start from these
            ' settings.
            File.Delete(SettingsFile)
        End Try
    End Sub

    <Fact>
    Public Sub CellsOfABlockStopAtItsImageCount()
        Using c = NewControl()
            ' Starts layBounds empty, so the count below holds only this block's cells.
            c.GetType().GetField("layBounds", Flags).SetValue(c, New List(Of RectangleF))
            ' Five images at two per line fill rows 0, 0, 1, 1 and 2. The fifth (index 4) sits in
            ' row 4 \ 2 = 2, so its Y is expected at 0.1 + 2 x 3.2 = 6.5. That is a row pitch 0.2
            ' greater than the height of 3.
            Invoke(c, "GenerateRectangle", New General.LayoutBlock With {.RectangleWidth = 2, .RectangleHeight = 3, .ImageNumber = 5, .ImagesPerLine = 2})
            Dim cells As List(Of RectangleF) = Field(c, "layBounds")
            Assert.Equal(5, cells.Count)
            ' Compared to 3 decimal places.
            Assert.Equal(0.1 + 2 * 3.2, cells(4).Y, 3)
        End Using
    End Sub

    <Fact>
    Public Sub ANewQueueIsNotTurnedByTheLastOnesRotation()
        Using c = NewControl()
            c.Init(Queue(), Labels(), True)
            ClickLayout(c, "Full Page Images")
            ' On a portrait page the new landscape picture is turned 90 degrees clockwise, once.
            Dim pic As Image = Picture(600, 400, Color.Blue)
            ' The asserts below read pic itself, so Init is expected to turn the caller's image
            ' object in place.
            c.Init(New List(Of Image) From {pic}, Labels(), False)
            Assert.Equal(New Size(400, 600), pic.Size)
            ' A clockwise turn moves the top-left red square to the top right. In the new
            ' 400-pixel width it covers x 380 to 399 and y 0 to 19, so (395, 5) is red.
            Assert.Equal(Color.Red.ToArgb(), CType(pic, Bitmap).GetPixel(395, 5).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub APagePanelLeftBehindByALayoutChangePaintsNothing()
        Using c = NewControl()
            c.Init(Queue(), Labels(), True)
            ' Keeps a page panel from before the layout change.
            Dim old As Panel = CType(Field(c, "pnlPages"), List(Of Panel))(0)
            ClickLayout(c, "Full Page Images")
            Using b As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(b)
                ' Calls the paint handler directly on the panel left over from the old layout. The
                ' test passes if the call returns without throwing.
                Invoke(c, "pnlImages_Paint", old, New PaintEventArgs(g, New Rectangle(0, 0, 10, 10)))
            End Using
        End Using
    End Sub
End Class
