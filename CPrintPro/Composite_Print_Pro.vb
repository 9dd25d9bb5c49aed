Option Compare Text

Imports System.IO
Imports System.Xml
Imports General

Public Class Composite_Print_Pro

#Region " Windows resize support "
    Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByRef dwBytes As Integer) As IntPtr
    Declare Function GlobalFree Lib "kernel32" (ByVal hMem As IntPtr) As Integer
    Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As IntPtr, ByVal Source As IntPtr, ByVal Length As Integer)

#End Region

#Region " RTV Basic "

    ''' <summary>
    ''' The order matters. LoadState sets UnitFactor, which the menu names use. LoadLayout must fill
    ''' Layouts before LoadPageSize reads them and builds the menu. The saved layout is then
    ''' replayed.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        MyBase.New()

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Enable software
        RegisterISourceDLL()

        'Load settings from file
        LoadState(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\print.xml")

        'Load layout data
        LoadLayout()

        'Load the page
        LoadPageSize()

        'Click the layout button
        If curLayoutMenuIndex > 0 AndAlso curLayoutMenuIndex < tlbLayout.DropDownItems.Count AndAlso tlbLayout.DropDownItems(curLayoutMenuIndex).GetType.Equals(GetType(ToolStripMenuItem)) Then
            ' Replays the saved choice through the click handler, so checks, curLayoutMenu and
            ' generation behave as for a user click. Index 0 is not replayed, and the type test
            ' skips separators.
            Dim args As New ToolStripItemClickedEventArgs(tlbLayout.DropDownItems(curLayoutMenuIndex))
            tlbLayout_DropDownItemClicked(tlbLayout, args)
        End If
    End Sub

    Public Function LoadState(ByVal fileName As String) As Boolean
        Dim objStream As XmlTextReader = Nothing

        Try
            objStream = New XmlTextReader(fileName)
            ' With no resolver, the reader does not fetch external resources referenced by the
            ' file.
            objStream.XmlResolver = Nothing

            While objStream.Read
                If objStream.IsStartElement("settings") Then

                    'Resize mode
                    SetResizeMode(objStream.GetAttribute("resize_mode"))

                    'Show labels
                    If objStream.GetAttribute("show_labels") = "true" Then
                        ' Any value other than "true" or "false", including a missing attribute,
                        ' leaves lblView unchanged.
                        lblView = True
                    ElseIf objStream.GetAttribute("show_labels") = "false" Then
                        lblView = False
                    End If

                    'Metric system
                    If objStream.GetAttribute("units") = "2" Then
                        ' Any units value other than "2", including a missing attribute, selects
                        ' inches.
                        UnitFactor = kUnitFactorCM
                    Else
                        UnitFactor = kUnitFactorInch
                    End If

                    'Zoom
                    Dim tmp As Double
                    ' Parsed with "." as the decimal separator, matching SaveState, so "1.5" reads
                    ' the same under every culture.
                    If Double.TryParse(objStream.GetAttribute("zoom"), _
                    System.Globalization.NumberStyles.Float, GetFormatProvider(), tmp) Then
                        ZoomFactor = tmp
                    End If

                    'Layout Index
                    Dim index As Integer
                    If Integer.TryParse(objStream.GetAttribute("layout"), index) Then
                        curLayoutMenuIndex = index
                    End If


                    'Best Fit Mode
                    If objStream.GetAttribute("best_fit") = "true" Then
                        BestFitMode = True
                        CropToFitMode = False
                    End If

                    'Crop to fit
                    If objStream.GetAttribute("crop_to_fit") = "true" Then
                        ' Checked after best_fit, so when both attributes are "true" crop-to-fit
                        ' wins. When neither is "true" the current modes stay.
                        BestFitMode = False
                        CropToFitMode = True
                    End If

                    'Auto Rotate
                    If objStream.GetAttribute("auto_rotate") = "true" Then
                        AutoRotateMode = True
                    ElseIf objStream.GetAttribute("auto_rotate") = "false" Then
                        AutoRotateMode = False
                    End If
                End If
            End While

        Catch ex As Exception
            If Not IsNothing(objStream) Then
                objStream.Close()
            End If

            ' A missing or unreadable file returns False before SetMenusStates. The Load handler
            ' syncs the menus later.
            Return False
        Finally
            If Not IsNothing(objStream) Then
                objStream.Close()
            End If
        End Try
        SetMenusStates()
        Return True
    End Function

    Public Function SaveState(ByVal fileName As String) As Boolean
        Dim objStream As XmlTextWriter = Nothing

        Try
            ' The attribute names written here must match those read by LoadState.
            objStream = New XmlTextWriter(fileName, System.Text.Encoding.ASCII)

            'Begin of settings rool
            objStream.WriteStartElement("settings")

            'Write resize mode
            objStream.WriteAttributeString("resize_mode", GetResizeModeName())
            'Write show label
            objStream.WriteAttributeString("show_labels", IIf(lblView, "true", "false"))
            'Wrute unit value
            objStream.WriteAttributeString("units", IIf(UnitFactor = kUnitFactorCM, "2", "1"))
            'Write zoom
            objStream.WriteAttributeString("zoom", ZoomFactor.ToString(GetFormatProvider()))
            'Write layout index
            objStream.WriteAttributeString("layout", curLayoutMenuIndex)
            'Write best fit mode
            objStream.WriteAttributeString("best_fit", IIf(BestFitMode, "true", "false"))
            'Write crop to fit
            objStream.WriteAttributeString("crop_to_fit", IIf(CropToFitMode, "true", "false"))
            'Write auto rotate
            objStream.WriteAttributeString("auto_rotate", IIf(AutoRotateMode, "true", "false"))

            'End of settings element
            objStream.WriteEndElement()
        Catch ex As Exception
            If Not IsNothing(objStream) Then
                objStream.Close()
            End If

            Return False
        Finally
            If Not IsNothing(objStream) Then
                objStream.Close()
            End If
        End Try

        Return True
    End Function

    ''' <summary>
    ''' PaperSize is in hundredths of an inch, so dividing by 100 gives inches. Letter, 850x1100,
    ''' becomes 8.5x11, and landscape swaps the two values.
    ''' </summary>
    Private Sub LoadPageSize()
        'Get the page size and check if landscape or portrait
        docPrint.DefaultPageSettings = dlgPageSetup.PageSettings()
        If Not docPrint.DefaultPageSettings.Landscape Then
            PageW = docPrint.DefaultPageSettings.PaperSize.Width / 100
            PageH = docPrint.DefaultPageSettings.PaperSize.Height / 100
        Else
            PageW = docPrint.DefaultPageSettings.PaperSize.Height / 100
            PageH = docPrint.DefaultPageSettings.PaperSize.Width / 100
        End If

        'Determine the layout group
        Dim mEnum As IDictionaryEnumerator = Layouts.GetEnumerator
        SelectedPageSize = Nothing
        ' The last matching group found by the enumerator wins. SelectedPageSize stays Nothing
        ' when none matches.
        While mEnum.MoveNext
            'As mentioned PageSize never will be "s"
            If Not mEnum.Key = "s" Then
                ' The "s" group holds the simple layouts and is not a page size; Support would
                ' fail converting it to integers.
                If Support(mEnum.Key) Then
                    SelectedPageSize = mEnum.Key
                End If
            End If
        End While

        'Couldn't find a layout page
        'use tiled images as the default
        If SelectedPageSize Is Nothing Then
            ' With no matching group, the menu holds only "Full Page Images" and the simple
            ' layouts.
            LayoutType = LayoutTypeEnum.FullPage
        End If

        layToMenu(SelectedPageSize)
    End Sub
    ''' <summary>
    ''' Menu order is: composite layouts of the page group, a separator, "Full Page Images", a
    ''' separator, then the simple layouts. Generate and the constructor rely on this order.
    ''' </summary>
    Private Sub layToMenu(ByVal index As String)
        tlbLayout.DropDownItems.Clear()

        ' If there is a predefined layout, add it in here
        If Not (index Is Nothing) Then
            Dim item As LayoutDataStruct
            For Each item In Layouts(index)
                ' Composite items are added first, so a composite item's drop-down index equals
                ' its index in Layouts(index). Generate uses that index directly.
                tlbLayout.DropDownItems.Add(CompositeLayoutName(item))
            Next
            tlbLayout.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
        End If

        ' Generate and ClickLayoutButton find this item by its exact text, so the text must not
        ' change here alone.
        tlbLayout.DropDownItems.Add("Full Page Images")
        tlbLayout.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)

        'Add here all simple layouts 
        Dim i As Integer
        For i = 0 To Layouts("s").Count - 1
            tlbLayout.DropDownItems.Add(SimpleLayoutName(Layouts("s")(i).SimpleLayout))
            ' The Tag holds the index into Layouts("s"). Generate passes it to SelectLayout for
            ' simple layouts.
            tlbLayout.DropDownItems(tlbLayout.DropDownItems.Count - 1).Tag = i
        Next i
    End Sub
    ''' <summary>
    ''' Builds names like "(2)3.5x5(1)5x7" from each block's count and size. In cm, 3.5 inches shows
    ''' as 8.9.
    ''' </summary>
    Private Function CompositeLayoutName(ByVal x As LayoutDataStruct) As String
        Dim name As String = Nothing

        Dim item As LayoutBlock
        For Each item In x.LayoutSet

            Dim strWid As String = String.Format("{0:0.#}", item.RectangleWidth * UnitFactor)
            Dim strHei As String = String.Format("{0:0.#}", item.RectangleHeight * UnitFactor)

            name = name & "(" & item.ImageNumber & ")" & strWid & "x" & strHei
        Next
        Return name
    End Function
    ''' <summary>
    ''' Gives, for example, "4x6 Images", or "10.2x15.2 Images" in cm. The trailing " Images" is
    ''' what Generate uses to recognize simple layouts.
    ''' </summary>
    Private Function SimpleLayoutName(ByVal x As SimpleLayoutBlock) As String
        Dim strWid As String = String.Format("{0:0.#}", x.RectangleWidth * UnitFactor)
        Dim strHei As String = String.Format("{0:0.#}", x.RectangleHeight * UnitFactor)

        Dim name As String = strWid & "x" & strHei & " Images"

        Return name
    End Function

    ''' <summary>
    ''' Keys look like "8x11". A page matches when each side is within 1 inch, so 8.5x11 matches
    ''' "8x11".
    ''' </summary>
    Private Function Support(ByVal key As String) As Boolean
        Dim res As Boolean = False

        Dim vector() As String = key.Split("x")
        Dim Width As Integer = CType(vector(0), Integer)
        Dim Height As Integer = CType(vector(1), Integer)

        'PageH, pagew in inches units
        'Checks if these layout pages are supported
        If Math.Abs(PageW - Width) < 1 AndAlso Math.Abs(PageH - Height) < 1 Then
            res = True
        End If

        Return res
    End Function

    ''' <summary>
    ''' Each line of the embedded layout.txt becomes one layout, grouped by its PageSize key. Label
    ''' spacing is applied once, at load time.
    ''' </summary>
    Private Sub LoadLayout()
        Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim strNameSpace As String = "CPrintPro"
        Dim resStream As Stream = assem.GetManifestResourceStream(strNameSpace & ".layout.txt")
        Dim reader As StreamReader = New StreamReader(resStream)

        While Not reader.EndOfStream
            Dim data As String = reader.ReadLine()
            If Not IsNothing(data) Then

                Dim x As LayoutDataStruct = New LayoutDataStruct(data)

                'Redistribute the layout space so it produces 
                'enough space for displaing lables
                x = AdjustLabelsSpaces(x)

                'Save current layout
                If Not Layouts.ContainsKey(x.PageSize) Then
                    Layouts.Add(x.PageSize, New List(Of LayoutDataStruct))
                End If
                Layouts(x.PageSize).Add(x)

            End If
        End While
    End Sub
    ''' <summary>
    ''' Moves blocks down until no block starts inside another block's area, where each block's area
    ''' includes a label strip under every row. Simple layouts already reserve the label height in
    ''' their row pitch, so they are returned unchanged.
    ''' </summary>
    Private Function AdjustLabelsSpaces(ByVal layout As LayoutDataStruct) As LayoutDataStruct
        If layout.IsSimpleLayout Then
            'No need for further processing because there
            'is enough space for labels
            Return layout
        End If
        'Put the blocks on right places so there
        'will be enough space for lables
        Dim rows1, rows2 As Integer
        Dim repeat As Boolean = True
        Dim X1, X2, X3, X4 As Double
        Dim Block1, Block2 As LayoutBlock

        While repeat
            repeat = False
            Dim i, j As Integer
            For i = 0 To layout.LayoutSet.Count - 1
                Block1 = layout.LayoutSet(i)
                'Find the number of lines 
                rows1 = (Block1.ImageNumber - 1) \ Block1.ImagesPerLine + 1
                Dim y11, y12 As Double
                y11 = Block1.Y
                ' The block height counts one label strip per row. Rows are rounded up: 5 images
                ' at 2 per line give (5 - 1) \ 2 + 1 = 3 rows.
                y12 = y11 + rows1 * (Block1.RectangleHeight + lblHeight)
                X1 = Block1.X
                X2 = X1 + Block1.ImagesPerLine * Block1.RectangleWidth

                'Check if any block intersect with Block1
                For j = 0 To layout.LayoutSet.Count - 1
                    If i = j Then Continue For
                    Block2 = layout.LayoutSet(j)
                    'Find the number of lines 
                    rows2 = (Block2.ImageNumber - 1) \ Block2.ImagesPerLine + 1

                    Dim y21, y22 As Double
                    y21 = Block2.Y
                    y22 = y21 + rows2 * (Block2.RectangleHeight + lblHeight)
                    X3 = Block2.X
                    X4 = X3 + Block2.ImagesPerLine * Block2.RectangleWidth
                    'Check if the 2 blocks intersects
                    If y11 < y21 AndAlso y12 > y21 AndAlso _
                       X3 < X2 AndAlso X4 > X1 Then
                        ' Only a block whose top lies strictly inside Block1's span and that
                        ' overlaps it horizontally is moved. Its top is set to Block1's bottom.
                        ' For example, Block1 at Y 0 with height 3 and one row ends at 3.2 with
                        ' lblHeight 0.2, so a block at Y 3 moves to 3.2.
                        repeat = True
                        Block2.Y += y12 - y21
                        layout.LayoutSet(j) = Block2
                        Exit For
                    End If
                Next
                ' After any move the scan restarts from the first block, because the moved block
                ' may now overlap others.
                If repeat Then Exit For
            Next
        End While

        Return layout
    End Function

    'Other init function
    Public Sub Init(ByVal _imglist As System.Collections.Generic.List(Of System.Drawing.Image), _
                    Optional ByVal ResetLayout As Boolean = False)
        ' Does nothing until Register has accepted a key.
        If Not Registered Then Exit Sub
        ImgList = _imglist
        lblList = New System.Collections.Generic.List(Of String)

        Dim I As Integer
        Rotated.Clear()
        For I = 0 To ImgList.Count - 1
            ' Rotated and lblList are indexed in parallel with ImgList; these images have no labels.
            Rotated.Add(False)
            lblList.Add("")
        Next

        ' Item 0 is always a menu item, either the first composite layout or "Full Page Images".
        ' It is checked only while no layout has been chosen, as in the other overload.
        If curLayoutMenu Is Nothing Then
            Dim Item As ToolStripMenuItem = tlbLayout.DropDownItems(0)
            Item.Checked = True
        End If

        'Enable controls
        cpTool.Enabled = True

        ' SelectedLayout stays -1 until the first generation, so the first Init always starts from
        ' layout 0.
        If SelectedLayout < 0 OrElse ResetLayout Then
            SelectLayout(0)
        Else
            SelectLayout(SelectedLayout)
        End If
    End Sub

    Public Sub Init(ByVal _imglist As System.Collections.Generic.List(Of System.Drawing.Image), _
                    ByVal _lbllist As System.Collections.Generic.List(Of String), _
                    Optional ByVal ResetLayout As Boolean = False)
        If Not Registered Then Exit Sub
        ImgList = _imglist
        lblList = _lbllist
        ' Only this overload sets lblLoaded, which enables scaling of the label rectangles.
        lblLoaded = True
        If ResetLayout Then
            ' A layout reset also hides the captions.
            lblView = False
        End If

        Dim I As Integer
        Rotated.Clear()
        For I = 0 To ImgList.Count - 1
            Rotated.Add(False)
        Next


        'Enable controls
        cpTool.Enabled = True

        If curLayoutMenu Is Nothing Then
            Dim Item As ToolStripMenuItem = tlbLayout.DropDownItems(0)
            Item.Checked = True
        End If

        If SelectedLayout < 0 OrElse ResetLayout Then
            SelectLayout(0)
        Else
            SelectLayout(SelectedLayout)
        End If
    End Sub

    Public Sub Clear()
        If Not Registered Then Exit Sub
        ' Clears the images and their labels but keeps the layout selection.
        Init(New System.Collections.Generic.List(Of System.Drawing.Image), False)
    End Sub
    Private Sub GenerateSelectedLayout(ByVal mLayout As LayoutDataStruct)
        Dim i As Integer
        For i = 0 To mLayout.LayoutSet.Count - 1
            GenerateRectangle(mLayout.LayoutSet(i))
        Next
    End Sub
    Private Sub GenerateRectangle(ByVal data As LayoutBlock)
        Dim columns As Integer = data.ImagesPerLine
        ' Rows are rounded up and the last row stops at ImageNumber cells, so 5 images at 2 per line
        ' give rows of 2, 2 and 1.
        Dim rows As Integer = (data.ImageNumber - 1) \ data.ImagesPerLine + 1
        Dim i, j, cellIndex As Integer
        For i = 0 To rows - 1
            For j = 0 To columns - 1
                cellIndex = i * columns + j
                If cellIndex >= data.ImageNumber Then Exit For

                ' Rows step by cell height plus PadY plus lblHeight, leaving a caption strip under
                ' each cell.
                layBounds.Add(New System.Drawing.RectangleF(0.1 + data.X + (data.RectangleWidth + PadX) * j, 0.1 + data.Y + (data.RectangleHeight + PadY + lblHeight) * i, data.RectangleWidth, data.RectangleHeight))
            Next
        Next

    End Sub
    Private Sub ClickLayoutButton(ByVal layout As Integer)
        ' Only the value 1000 is acted on. It selects the "Full Page Images" entry by its text,
        ' through the normal click handler.
        If layout = 1000 Then
            'Full Page Images
            Dim i As Integer
            For i = 0 To tlbLayout.DropDownItems.Count - 1
                If tlbLayout.DropDownItems(i).GetType.Equals(GetType(ToolStripMenuItem)) Then
                    Dim Item As ToolStripMenuItem = tlbLayout.DropDownItems(i)
                    If Item.Text = "Full Page Images" Then
                        tlbLayout_DropDownItemClicked(Item, _
                        New ToolStripItemClickedEventArgs(Item))
                        Exit Sub
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub tlbLayout_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tlbLayout.DropDownItemClicked
        ' Separators in the drop-down are ignored.
        If Not e.ClickedItem.GetType Is GetType(ToolStripMenuItem) Then
            Exit Sub
        End If
        Dim Item As ToolStripMenuItem = e.ClickedItem

        ' Clicking the item that is already checked does nothing, so the pages are not
        ' regenerated.
        If Not Item.Checked Then
            Dim i As Integer
            For i = 0 To tlbLayout.DropDownItems.Count - 1

                If tlbLayout.DropDownItems(i).GetType.Equals(GetType(ToolStripMenuItem)) Then
                    Dim Item2 As ToolStripMenuItem = tlbLayout.DropDownItems(i)
                    Item2.Checked = False
                End If
                If tlbLayout.DropDownItems(i) Is Item Then curLayoutMenuIndex = i
            Next
            Item.Checked = True
            curLayoutMenu = Item
            tlbLayout.HideDropDown()

            'Generate the desired layout
            Generate()
        End If
    End Sub

    Private Sub Generate()
        If curLayoutMenu.Text = "Full Page Images" Then
            LayoutType = LayoutTypeEnum.FullPage
            SelectLayout(1000)

        ElseIf curLayoutMenu.Text <> "" AndAlso curLayoutMenu.Text.IndexOf("Images") >= 0 Then
            LayoutType = LayoutTypeEnum.Simple
            SelectLayout(curLayoutMenu.Tag)

        Else
            ' Valid only because composite items occupy the first drop-down positions.
            Dim index As Integer = tlbLayout.DropDownItems.IndexOf(curLayoutMenu)
            LayoutType = LayoutTypeEnum.Composite
            SelectLayout(index)
        End If
    End Sub
    ''' <summary>
    ''' Turns an image 90 degrees when that lets it be drawn larger in its cell. For a 4x6 cell and
    ''' a 600x400 image, the unrotated scale is 4/600 and the rotated scale is 4/400, so it rotates.
    ''' The rotation changes the caller's Image objects in place.
    ''' </summary>
    Private Sub AutoRotate()
        'Compare the image size with page size and auto rotate the image  
        'to fit best on each page
        If LayoutType = LayoutTypeEnum.Simple OrElse LayoutType = LayoutTypeEnum.FullPage Then
            Dim Factor1, Factor2 As Double
            Dim I As Integer
            For I = 0 To ImgList.Count - 1
                Dim PWidth As Double = layBounds.Item(I).Width
                Dim PHeight As Double = layBounds.Item(I).Height

                Dim ImgWidth As Double = ImgList(I).Width
                Dim ImgHeight As Double = ImgList(I).Height

                'The function returns the scale faktor for the image
                'It not calles to ingoe the aspect ratio
                If PWidth / ImgWidth < PHeight / ImgHeight Then
                    Factor1 = PWidth / ImgWidth
                Else
                    Factor1 = PHeight / ImgHeight
                End If


                'Roate the image an cal again
                ImgWidth = ImgList(I).Height
                ImgHeight = ImgList(I).Width
                If PWidth / ImgWidth < PHeight / ImgHeight Then
                    Factor2 = PWidth / ImgWidth
                Else
                    Factor2 = PHeight / ImgHeight
                End If

                'Check if the image needs to be rotated
                If Factor2 > Factor1 Then
                    'Rotate by 90
                    ImgList(I).RotateFlip(RotateFlipType.Rotate90FlipNone)
                    'Mark as rotated
                    Rotated(I) = True
                End If
            Next
        Else
            'For a given layout When a resize mode is selected it 
            'changes each image size When calculating the Images to fit 
            'in the layout
            Dim Factor1, Factor2 As Double
            Dim I As Integer
            For I = 0 To ImgList.Count - 1
                Dim PWidth As Double = layBounds.Item(I Mod layBounds.Count).Width
                Dim PHeight As Double = layBounds.Item(I Mod layBounds.Count).Height

                Dim ImgWidth As Double = ImgList(I).Width
                Dim ImgHeight As Double = ImgList(I).Height

                'The function returns the scale faktor for the image
                'It not calles to ingoe the aspect ratio
                If PWidth / ImgWidth < PHeight / ImgHeight Then
                    Factor1 = PWidth / ImgWidth
                Else
                    Factor1 = PHeight / ImgHeight
                End If


                'Rotate the image and calc again
                ImgWidth = ImgList(I).Height
                ImgHeight = ImgList(I).Width
                If PWidth / ImgWidth < PHeight / ImgHeight Then
                    Factor2 = PWidth / ImgWidth
                Else
                    Factor2 = PHeight / ImgHeight
                End If

                'Check if the image needs to be rotated
                If Factor2 > Factor1 Then
                    'Rotate by 90
                    Me.ImgList(I).RotateFlip(RotateFlipType.Rotate90FlipNone)
                    'Mark as rotated
                    Rotated(I) = True
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Undoes every rotation recorded in Rotated, so rotations do not stack across regenerations.
    ''' Rotate270 reverses the earlier Rotate90.
    ''' </summary>
    Private Sub DeRotate()
        Dim i As Integer
        For i = 0 To ImgList.Count - 1
            If Rotated(i) Then
                Rotated(i) = False
                ImgList(i).RotateFlip(RotateFlipType.Rotate270FlipNone)
            End If
        Next
    End Sub
    ''' <summary>
    ''' For a rotated image the axes are swapped back, giving the size the image had before
    ''' AutoRotate turned it.
    ''' </summary>
    Private Function GetImageSize(ByVal index As Integer) As SizeF
        'Get a rotated image so it remains in its own page
        If Rotated(index) Then
            GetImageSize.Width = ImgList(index).Height
            GetImageSize.Height = ImgList(index).Width
        Else
            GetImageSize.Width = ImgList(index).Width
            GetImageSize.Height = ImgList(index).Height
        End If
    End Function

    Private Sub SelectLayout(ByVal index As Integer)
        SelectedLayout = index

        ' Before Init there is no image list, so only SelectedLayout is recorded.
        If Not ImgList Is Nothing Then
            If LayoutType = LayoutTypeEnum.Simple OrElse LayoutType = LayoutTypeEnum.FullPage Then
                GenerateSimplePanels(index)
            Else
                GeneratePanels(index)
            End If
            PlacePanels()
        End If
    End Sub
    Private Sub GenerateSimplePanels(ByVal index As Integer)
        'Local variables

        'Containts the rectangles to place the images
        layBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        'Contains the images bounds
        imgBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        'To remember on which page to place the image
        imgPageNr = New System.Collections.Generic.List(Of Integer)
        lblBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        'Contains the resulted images
        imgPages = New System.Collections.Generic.List(Of System.Drawing.Image)

        'Contains the imgPages stored in a panel
        pnlPages = New System.Collections.Generic.List(Of Panel)

        'Contains the shadow effect
        pnlShadows = New System.Collections.Generic.List(Of Panel)

        pnlMain.Controls.Clear()
        ' Lets the emptied preview repaint before the long, blocking generation.
        System.Windows.Forms.Application.DoEvents()

        'Show progress window
        Dim dlg As dlgProgress = New dlgProgress()
        If ShowProgressWindow Then
            dlg.StartPosition = FormStartPosition.Manual
            ' Centres the progress window over this control, in screen coordinates.
            dlg.Location = New System.Drawing.Point((Me.Width - dlg.Width) / 2 + PointToScreen(New Point(0, 0)).X, (Me.Height - dlg.Height) / 2 + PointToScreen(New Point(0, 0)).Y)
            dlg.Size = New System.Drawing.Size(233, 67)
            dlg.Show()
        End If

        'Generate the page content
        Dim mGraph As Graphics
        Dim mImg As Bitmap

        'Deretate the images
        DeRotate()

        Dim selection As SimpleLayoutBlock
        If LayoutType = LayoutTypeEnum.Simple Then
            ' For Simple, index is a position in Layouts("s"). For FullPage the index is ignored
            ' and the single cell is the whole page, so each image gets its own page.
            selection = Layouts(SimplePageSize)(index).SimpleLayout()
        ElseIf LayoutType = LayoutTypeEnum.FullPage Then
            selection = New SimpleLayoutBlock()
            selection.RectangleWidth = PageW
            selection.RectangleHeight = PageH
        End If
        Dim cellH, cellW, x, y As Double
        ' The row pitch adds lblHeight under each cell, so captions never overlap the next row.
        cellH = selection.RectangleHeight
        cellW = selection.RectangleWidth
        x = 0
        y = 0
        Dim pageNr As Integer = 0

        'Layout parameters
        Dim I, j, k As Integer

        For I = 0 To ImgList.Count - 1
            'Calculate the place for the image
            Dim mRect As RectangleF = New RectangleF(x * (cellW + PadX), y * (cellH + PadY + lblHeight), cellW, cellH)

            ' x and y count cells, not inches. With an 8.5 inch page and 4 inch cells, x = 1 fits
            ' (4 + 4 <= 8.5) and x = 2 wraps (12 > 8.5).
            x += 1
            If x * (cellW + PadX) + cellW > PageW Then
                x = 0
                y += 1
            End If
            layBounds.Add(mRect)
            ' imgPageNr records the page each image lands on. The drawing loop below starts a new
            ' bitmap when this number increases.
            imgPageNr.Add(pageNr)
            ' When the next row would pass the page bottom, y restarts at 0 and the page number
            ' advances. Each page therefore reuses the same coordinates.
            If y * (cellH + PadY + lblHeight) + cellH > PageH Then
                y = 0
                pageNr += 1
            End If
        Next

        ' Must run after layBounds is built and before imgPlace, because imgPlace reads the
        ' possibly rotated width and height.
        If AutoRotateMode Then AutoRotate()

        'Layout the images        
        For j = 0 To ImgList.Count - 1
            'Get the image bounds
            Dim mRect As RectangleF = imgPlace(layBounds(j), ImgList(j).Width, ImgList(j).Height)
            imgBounds.Add(mRect)
            lblBounds.Add(lblPlace(layBounds(j)))

            ' Progress runs in bands: 20-40 placing, 40-60 scaling, 60-80 drawing. PlacePanels
            ' then fills 80-100. The bar is updated even when the dialog is hidden.
            dlg.ProgressBar1.Value = 20 + 20 * ((j + 1) / ImgList.Count)
        Next

        'Save the DPI values as public variable for later use
        DPIX = 50 * ZoomFactor
        ' The preview renders at 50 pixels per inch times the zoom. At 100% a Letter page (8.5x11
        ' inches) becomes a 425x550 pixel bitmap.
        DPIY = 50 * ZoomFactor

        'Adjust the rectangles to fit the page
        For j = 0 To imgBounds.Count - 1
            Dim mRect As RectangleF = imgBounds(j)
            mRect.X *= DPIX
            mRect.Y *= DPIY
            mRect.Width *= DPIX
            mRect.Height *= DPIY
            imgBounds(j) = mRect

            'Labels bounds
            If lblLoaded Then
                ' Label rectangles are converted to pixels only when labels were loaded through
                ' the Init overload that takes labels.
                mRect = lblBounds(j)
                mRect.X *= DPIX
                mRect.Y *= DPIY
                mRect.Width *= DPIX
                mRect.Height *= DPIY
                lblBounds(j) = mRect
            End If

            dlg.ProgressBar1.Value = 40 + 20 * ((j + 1) / imgBounds.Count)
        Next

        'Calculate the thumb to fit
        mImg = New Bitmap(DPIX * PageW, DPIY * PageH, Imaging.PixelFormat.Format24bppRgb)
        mGraph = Graphics.FromImage(mImg)
        mGraph.Clear(Color.White)

        Dim itm As Object = 0

        'Place the images 
        For k = 0 To ImgList.Count - 1
            ' Crop-to-fit fills the whole cell and cuts the overflowing side equally on both ends.
            If CropToFitMode Then
                'Calculate the resulted rectangle
                Dim newR As RectangleF = layBounds.Item(k)
                newR.X = newR.X * DPIX
                newR.Y = newR.Y * DPIY
                newR.Width = newR.Width * DPIX
                newR.Height = newR.Height * DPIY

                'Calculate the restricted rectangle from the original image
                Dim ratio As Double
                Dim dif As Double
                Dim imgR As RectangleF
                ' The equality tests are exact because imgPlace leaves one side of the cell
                ' unchanged and both rectangles are scaled by the same DPI. Whichever side matches
                ' tells whether the overflow is vertical or horizontal.
                If imgBounds.Item(k).Width = newR.Width Then
                    ratio = ImgList.Item(k).Width / imgBounds.Item(k).Width
                    dif = Math.Abs(imgBounds.Item(k).Height - newR.Height) / 2
                    imgR = New RectangleF(0, dif, newR.Width, newR.Height)
                ElseIf imgBounds.Item(k).Height = newR.Height Then
                    ratio = ImgList.Item(k).Height / imgBounds.Item(k).Height
                    dif = Math.Abs(imgBounds.Item(k).Width - newR.Width) / 2
                    imgR = New RectangleF(dif, 0, newR.Width, newR.Height)
                End If

                ' Converts the centred window from page pixels to source pixels. For a 200x100
                ' cell and an 800x800 image, imgBounds is 200x200, dif is 50, and the window
                ' (0,50,200,100) times ratio 4 becomes (0,200,800,400).
                imgR.X = imgR.X * ratio
                imgR.Y = imgR.Y * ratio
                imgR.Width = imgR.Width * ratio
                imgR.Height = imgR.Height * ratio

                'Draw the image
                DrawImage(mGraph, ImgList.Item(k), newR, imgR)
            End If

            If BestFitMode Then
                DrawImage(mGraph, ImgList.Item(k), imgBounds.Item(k))
            End If
            If lblView Then
                mGraph.DrawString(lblList(k), GenLblFont(DPIY), Brushes.Black, lblBounds.Item(k))
            End If

            'check if we need to start a fresh page
            If k < imgBounds.Count - 1 Then
                Dim ii As RectangleF = imgBounds.Item(k + 1)
                ii.Intersect(imgBounds.Item(k))
            End If
            If k < imgBounds.Count - 1 AndAlso imgPageNr(k + 1) > imgPageNr(k) Then
                ' layOnPage becomes the number of images on the page just finished.
                layOnPage = itm + 1
                itm = 0
                imgPages.Add(mImg)
                mImg = New Bitmap(DPIX * PageW, DPIY * PageH, Imaging.PixelFormat.Format24bppRgb)
                mGraph = Graphics.FromImage(mImg)
                mGraph.Clear(Color.White)
            Else
                itm += 1
            End If

            dlg.ProgressBar1.Value = 60 + 20 * ((k + 1) / ImgList.Count)
        Next

        ' An empty image list adds no page, so the preview shows nothing.
        If itm <> 0 Then
            imgPages.Add(mImg)
        End If

        dlg.Close()
    End Sub
    Private Sub GeneratePanels(ByVal index As Integer)
        'Local variables
        Dim I, j, k As Integer

        'Containts the rectangles to place the images
        layBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        'Contains the images bounds
        imgBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        lblBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        'Contains the resulted images 
        imgPages = New System.Collections.Generic.List(Of System.Drawing.Image)

        'Deretate the images
        DeRotate()

        System.Windows.Forms.Application.DoEvents()

        'Show progress window
        Dim dlg As dlgProgress = New dlgProgress()
        'Show progress window
        If ShowProgressWindow Then
            dlg.StartPosition = FormStartPosition.Manual
            dlg.Location = New System.Drawing.Point((Me.Width - dlg.Width) / 2 + PointToScreen(New Point(0, 0)).X, (Me.Height - dlg.Height) / 2 + PointToScreen(New Point(0, 0)).Y)
            dlg.Size = New System.Drawing.Size(233, 67)
            dlg.Show()
        End If

        'Generate the page content
        Dim mGraph As Graphics
        Dim mImg As Bitmap

        'Create the selected layout
        GenerateSelectedLayout(Layouts(SelectedPageSize)(index))

        dlg.ProgressBar1.Value = 20

        If AutoRotateMode Then AutoRotate()

        'Layout the images
        For j = 0 To ImgList.Count - 1
            'Get the image bounds
            Dim mRect As RectangleF = imgPlace(layBounds.Item(j Mod layBounds.Count), ImgList(j).Width, ImgList(j).Height)
            ' Image j uses cell j Mod the cell count, so the same cell set repeats on every page.
            imgBounds.Add(mRect)
            lblBounds.Add(lblPlace(layBounds.Item(j Mod layBounds.Count)))

            dlg.ProgressBar1.Value = 20 + 20 * ((j + 1) / ImgList.Count)
        Next

        'Save the DPI values as public variable for later use
        DPIX = 50 * ZoomFactor
        DPIY = 50 * ZoomFactor

        'Adjust the rectangles to fit the page
        For j = 0 To imgBounds.Count - 1
            Dim mRect As RectangleF = imgBounds(j)
            mRect.X *= DPIX
            mRect.Y *= DPIY
            mRect.Width *= DPIX
            mRect.Height *= DPIY
            imgBounds(j) = mRect

            'Labels bounds
            If lblLoaded Then
                mRect = lblBounds(j)
                mRect.X *= DPIX
                mRect.Y *= DPIY
                mRect.Width *= DPIX
                mRect.Height *= DPIY
                lblBounds(j) = mRect
            End If


            dlg.ProgressBar1.Value = 40 + 20 * ((j + 1) / imgBounds.Count)
        Next

        'Calculate the thumb to fit
        mImg = New Bitmap(DPIX * PageW, DPIY * PageH, Imaging.PixelFormat.Format24bppRgb)
        mGraph = Graphics.FromImage(mImg)
        mGraph.Clear(Color.White)
        Dim itm As Object = 0

        'Place the images 
        For k = 0 To ImgList.Count - 1
            If lblView Then
                mGraph.DrawString(lblList(k), GenLblFont(DPIY), Brushes.Black, lblBounds.Item(k))
            End If
            If CropToFitMode Then
                'Calculate the resulted rectangle
                Dim newR As RectangleF = layBounds.Item(k Mod layBounds.Count)
                newR.X = newR.X * DPIX
                newR.Y = newR.Y * DPIY
                newR.Width = newR.Width * DPIX
                newR.Height = newR.Height * DPIY

                'Calculate the restricted rectangle from the original image
                Dim ratio As Double
                Dim dif As Double
                Dim imgR As RectangleF
                If imgBounds.Item(k).Width = newR.Width Then
                    ratio = ImgList.Item(k).Width / imgBounds.Item(k).Width
                    dif = Math.Abs(imgBounds.Item(k).Height - newR.Height) / 2
                    imgR = New RectangleF(0, dif, newR.Width, newR.Height)
                ElseIf imgBounds.Item(k).Height = newR.Height Then
                    ratio = ImgList.Item(k).Height / imgBounds.Item(k).Height
                    dif = Math.Abs(imgBounds.Item(k).Width - newR.Width) / 2
                    imgR = New RectangleF(dif, 0, newR.Width, newR.Height)
                End If

                imgR.X = imgR.X * ratio
                imgR.Y = imgR.Y * ratio
                imgR.Width = imgR.Width * ratio
                imgR.Height = imgR.Height * ratio

                'Draw the image
                DrawImage(mGraph, ImgList.Item(k), newR, imgR)
            End If

            If BestFitMode Then
                DrawImage(mGraph, ImgList.Item(k), imgBounds.Item(k))
            End If

            'check if we need to start a fresh page
            If itm = layBounds.Count - 1 Then
                ' A page is closed after every layBounds.Count images. With 3 cells and 7 images
                ' the pages hold 3, 3 and 1.
                itm = 0
                imgPages.Add(mImg)
                mImg = New Bitmap(DPIX * PageW, DPIY * PageH, Imaging.PixelFormat.Format24bppRgb)
                mGraph = Graphics.FromImage(mImg)
                mGraph.Clear(Color.White)
            Else
                itm += 1
            End If

            dlg.ProgressBar1.Value = 60 + 20 * ((k + 1) / ImgList.Count)
        Next

        'Add also the last page to the done pages if is the case
        If itm <> 0 Then
            ' Adds the partial last page. When the image count is an exact multiple of the cell
            ' count, every page has already been added.
            imgPages.Add(mImg)
        End If

        dlg.Close()
    End Sub
    ''' <summary>
    ''' Creates one panel per page bitmap. The paint handler finds a page by the panel's position in
    ''' pnlPages, so pnlPages and imgPages must stay in the same order.
    ''' </summary>
    Private Sub PlacePanels()
        'Containts the imgPages stored in a panel
        pnlPages = New System.Collections.Generic.List(Of Panel)
        'Contains the shadow effect
        pnlShadows = New System.Collections.Generic.List(Of Panel)

        pnlMain.Controls.Clear()
        System.Windows.Forms.Application.DoEvents()
        'Show progress window
        Dim dlg As dlgProgress = New dlgProgress()
        'Show progress window
        If ShowProgressWindow Then
            dlg.StartPosition = FormStartPosition.Manual
            dlg.Location = New System.Drawing.Point((Me.Width - dlg.Width) / 2 + PointToScreen(New Point(0, 0)).X, (Me.Height - dlg.Height) / 2 + PointToScreen(New Point(0, 0)).Y)
            dlg.Size = New System.Drawing.Size(233, 67)
            dlg.Show()
        End If

        'Get the Visible Rectangle
        'Note Can't use clientRectangle here because
        'We must consider the scroll bars
        Dim pRect As Rectangle = pnlMain.DisplayRectangle

        'Place the Panels
        Dim i, j, k, W, Y As Integer
        Dim X As Double
        For i = 0 To imgPages.Count - 1
            'Create the new Panel
            pnlPages.Add(New Panel())
            'Make panel size the same as on screen image
            pnlPages.Item(i).Width = CInt(DPIX * PageW)
            pnlPages.Item(i).Height = CInt(DPIY * PageH)

            'Find the place
            If pnlPages.Item(i).Width + 2 * PadX * DPIX > pRect.Width Then
                ' When a page plus side padding is wider than the view, pages stack vertically at
                ' the left.
                pnlPages(i).Location = New System.Drawing.Point(PadX * DPIX, PadY * DPIY + i * (pnlPages.Item(i).Height + PadY * DPIY))
            Else
                ' Centres the row using the width left over after whole pages. A 669 pixel view
                ' with 425 pixel pages gives 669 Mod 425 = 244, so the offset is 122.
                X = (pRect.Width Mod (pnlPages.Item(i).Width + PadX * DPIX) - PadX * DPIX) \ 2

                ' Starts a new row when the next page would pass the right edge. j and k carry
                ' across iterations as column and row.
                If PadX * DPIX + (pnlPages.Item(i).Width + PadX * DPIX) + j * (pnlPages.Item(i).Width + PadX * DPIX) > pRect.Width Then
                    k += 1
                    j = 0
                End If
                W = PadX * DPIX + j * (pnlPages.Item(i).Width + PadX * DPIX)
                Y = PadY * DPIY + k * (pnlPages.Item(i).Height + PadY * DPIY)
                pnlPages(i).Location = New System.Drawing.Point(X + W, Y)
            End If

            pnlPages.Item(i).BackColor = System.Drawing.Color.White
            pnlPages.Item(i).BorderStyle = BorderStyle.FixedSingle

            'Set paint property
            AddHandler pnlPages.Item(i).Paint, AddressOf pnlImages_Paint

            'Add to mainPanel
            pnlMain.Controls.Add(pnlPages(i))

            j += 1
            dlg.ProgressBar1.Value = 80 + 20 * ((i + 1) / imgPages.Count)
        Next

        dlg.Close()
    End Sub
    ''' <summary>
    ''' Moves the existing panels after a resize without regenerating the page bitmaps.
    ''' </summary>
    Private Sub ResizePlacePanels()
        pnlMain.SuspendLayout()

        Dim j, k As Integer
        For i As Integer = 0 To pnlPages.Count - 1
            Dim pnl As Panel = pnlPages.Item(i)

            'Find the place for this panel
            If pnl.Width + 2 * PadX * DPIX > pnlMain.Width Then
                'Place horizontaly the panel at left margin
                pnlPages(i).Location = New System.Drawing.Point(PadX * DPIX, PadY * DPIY + i * (pnl.Height + PadY * DPIY))
            Else
                'If the space is enough, place the new panel
                'Place horizontaly the panel in the center

                Dim X As Double = (pnlMain.Width Mod (pnl.Width + PadX * DPIX) - PadX * DPIX) / 2
                If pnl.Width + 2 * PadX * DPIX + j * (pnl.Width + PadX * DPIX) > pnlMain.Width Then
                    k += 1
                    j = 0
                End If
                Dim W As Integer = PadX * DPIX + j * (pnl.Width + PadX * DPIX)
                Dim Y As Integer = PadY * DPIY + k * (pnl.Height + PadY * DPIY)
                pnlPages(i).Location = New System.Drawing.Point(X + W, Y)
            End If
            j += 1
        Next

        pnlMain.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Returns the image rectangle in inches for one cell. In best-fit mode it lies inside the
    ''' cell; in crop mode it overhangs the cell on one axis.
    ''' </summary>
    Private Function imgPlace(ByVal layRectangle As System.Drawing.RectangleF, ByVal imgW As Double, ByVal imgH As Double)
        'Return the best fit for the image
        Dim w, h As Double
        Dim place As RectangleF = layRectangle

        w = layRectangle.Width
        h = layRectangle.Height

        If BestFitMode Then
            'Prevent image croped 
            'Correct image size to maintain only a side equal with the rectangle
            If w / imgW < h / imgH Then
                ' The smaller factor is used, so the whole image fits inside. For a 4x6 cell and a
                ' 3000x2000 image the factor is 4/3000, giving 4x2.667. The rectangle keeps the
                ' cell's top-left corner.
                BestFactor = w / imgW
                h = BestFactor * imgH
                place.Height = h
            Else
                BestFactor = h / imgH
                w = BestFactor * imgW
                place.Width = w
            End If
        ElseIf CropToFitMode Then
            If w / imgW < h / imgH Then
                ' The larger of the two scale factors is used, so the image covers the cell. For a
                ' 4x2 cell and an 800x800 image the factor is 4/800 and the height becomes 4,
                ' overflowing by 2.
                CropFactor = h / imgH
                w = CropFactor * imgW
                place.Width = w
            Else
                CropFactor = w / imgW
                h = CropFactor * imgH
                place.Height = h
            End If
        End If

        Return place
    End Function

    ''' <summary>
    ''' The label is a strip lblHeight tall, as wide as the cell and directly under it, in inches.
    ''' </summary>
    Private Function lblPlace(ByVal layRectangle As System.Drawing.RectangleF)
        Dim place As RectangleF
        place.Height = lblHeight
        place.Width = layRectangle.Width
        place.X = layRectangle.X
        place.Y = layRectangle.Height + layRectangle.Y

        Return place
    End Function

    Private Sub pnlImages_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim mPanel As Panel = sender
        'Get the panel index
        Dim mIndex As Integer = pnlPages.IndexOf(mPanel)

        'Draw in the panel with the full resolution
        drawImages(mIndex, e.Graphics)
    End Sub

    Private Sub drawImages(ByVal Index As Integer, ByVal Graph As System.Drawing.Graphics)
        ' A panel no longer in pnlPages (index -1) or past the last page draws nothing.
        If Index < 0 OrElse Index >= imgPages.Count Then
            Exit Sub
        End If

        Graph.Clear(Color.White)
        Graph.DrawImage(imgPages(Index), 0, 0)
    End Sub
    ''' <summary>
    ''' Matches the codec's FormatDescription (JPEG, TIFF and so on) ignoring case, with "jpg"
    ''' accepted as JPEG. Returns Nothing when no encoder matches.
    ''' </summary>
    Private Function GetEncoderInfo(ByVal type As String) As System.Drawing.Imaging.ImageCodecInfo
        If String.Compare(type, "jpg", True) = 0 Then
            'Jpg is a differrent extension for same format
            type = "jpeg"
        End If

        Dim encs() As System.Drawing.Imaging.ImageCodecInfo
        encs = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        For Each enc As System.Drawing.Imaging.ImageCodecInfo In encs
            If String.Compare(enc.FormatDescription, type, True) = 0 Then
                Return enc
            End If
        Next enc
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds folder/name plus a zero-padded counter plus "." plus the file-type text. Value 4,
    ''' start 1 and 3 digits give "005". Counters longer than the digit count are not cut.
    ''' </summary>
    Private Function GeneratePath(ByVal Value As Integer, ByVal startP As String, ByVal name As String)
        Dim strP, strN As String
        Dim startN As Integer = CType(dlgPrintToFile.nudCountStart.Value, Integer)
        Dim digits As Integer = CType(dlgPrintToFile.nudDigits.Value, Integer)
        Dim fileExt As String = dlgPrintToFile.cmbFileType.SelectedItem.ToString()

        strN = (Value + startN).ToString()
        Dim i As Integer
        For i = 1 To digits - strN.Length
            strN = "0" & strN
        Next

        strP = IO.Path.Combine(startP, name & strN & "." & fileExt)

        Return strP
    End Function

    ''' <summary>
    ''' Setting ZoomFactor to DPI / 50 makes DPIX = 50 * ZoomFactor equal the requested DPI. For
    ''' example, 300 DPI gives zoom 6 and a 2550x3300 Letter page.
    ''' </summary>
    Private Sub tlbPrintToFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbPrintToFile.Click

        'Generate a preview page with the high resolution
        If dlgPrintToFile.ShowDialog() = Windows.Forms.DialogResult.OK Then

            'Remember the preview zoom
            Dim oldZoom As Double = ZoomFactor

            'First adjust the DPI value set from dialog
            ZoomFactor = dlgPrintToFile.nudDPI.Value / 50

            'This consume resources ?
            If LayoutType = LayoutTypeEnum.Simple OrElse LayoutType = LayoutTypeEnum.FullPage Then
                GenerateSimplePanels(SelectedLayout)
            Else
                GeneratePanels(SelectedLayout)
            End If

            Dim fileT As String = dlgPrintToFile.cmbFileType.SelectedItem.ToString()
            Dim tifCompr As Integer = dlgPrintToFile.cmbTiffCompression.SelectedIndex
            Dim jQuality As Integer = dlgPrintToFile.nudJQuality.Value
            Dim startP As String = dlgPrintToFile.dlgFolderBr.SelectedPath
            Dim name As String = dlgPrintToFile.tbxFileName.Text

            ' The combo text is lowercased only for this match; GeneratePath still uses the text
            ' as shown as the extension.
            fileT = fileT.ToLower
            Select Case fileT
                Case "jpeg"
                    Dim jgpEnc As System.Drawing.Imaging.ImageCodecInfo = GetEncoderInfo(fileT)

                    'Create an EncoderParameters object.
                    Dim myEncoderParams As System.Drawing.Imaging.EncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)

                    'Set quality
                    myEncoderParams.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Quality, jQuality)

                    'Save the image pages
                    Dim i As Integer
                    For i = 0 To imgPages.Count - 1
                        Dim filePath As String = GeneratePath(i, startP, name)
                        Dim img As System.Drawing.Image = imgPages(i)
                        img.Save(filePath, jgpEnc, myEncoderParams)
                    Next

                Case "tiff"
                    Dim tiffEnc As System.Drawing.Imaging.ImageCodecInfo = GetEncoderInfo(fileT)

                    'Create an EncoderParameters object.
                    Dim myEncoderParams As System.Drawing.Imaging.EncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)

                    'Set compression
                    Dim tmp As Integer
                    ' Index 0 means no compression, 1 means RLE, and any other index means LZW.
                    If tifCompr = 0 Then
                        tmp = System.Drawing.Imaging.EncoderValue.CompressionNone
                    ElseIf tifCompr = 1 Then
                        tmp = System.Drawing.Imaging.EncoderValue.CompressionRle
                    Else
                        tmp = System.Drawing.Imaging.EncoderValue.CompressionLZW
                    End If
                    myEncoderParams.Param(0) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.Compression, tmp)

                    'Save the image pages
                    Dim i As Integer
                    For i = 0 To imgPages.Count - 1
                        Dim img As System.Drawing.Image = imgPages(i)
                        Dim filePath As String = GeneratePath(i, startP, name)
                        img.Save(filePath, tiffEnc, myEncoderParams)
                    Next
                Case "bmp"
                    'Save the image pages
                    Dim i As Integer
                    For i = 0 To imgPages.Count - 1
                        Dim img As System.Drawing.Image = imgPages(i)
                        Dim filePath As String = GeneratePath(i, startP, name)
                        img.Save(filePath, System.Drawing.Imaging.ImageFormat.Bmp)
                    Next
                Case "png"
                    'Save the image pages
                    Dim i As Integer
                    For i = 0 To imgPages.Count - 1
                        Dim img As System.Drawing.Image = imgPages(i)
                        Dim filePath As String = GeneratePath(i, startP, name)
                        img.Save(filePath, System.Drawing.Imaging.ImageFormat.Png)
                    Next
                Case "gif"
                    'Save the image pages
                    Dim i As Integer
                    For i = 0 To imgPages.Count - 1
                        Dim img As System.Drawing.Image = imgPages(i)
                        Dim filePath As String = GeneratePath(i, startP, name)
                        img.Save(filePath, System.Drawing.Imaging.ImageFormat.Gif)
                    Next
            End Select

            'Regenerate the page with the preview DPI values
            ZoomFactor = oldZoom
            SelectLayout(SelectedLayout)
        End If
    End Sub


    ''' <summary>
    ''' Builds only the rectangles for printing. Page bitmaps are drawn one at a time in
    ''' PrintOnePage, so only one full-resolution page exists at once.
    ''' </summary>
    Private Sub GeneratePrintPages()
        'Layout the images, for printing
        'Layout parameters
        'Containts the rectangles to place the images
        layBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        'Contains the images bounds
        imgBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)
        lblBounds = New System.Collections.Generic.List(Of System.Drawing.RectangleF)

        'Deretate the images
        DeRotate()

        'Create the selected layout
        If LayoutType = LayoutTypeEnum.Simple OrElse LayoutType = LayoutTypeEnum.FullPage Then
            Dim selection As SimpleLayoutBlock
            If LayoutType = LayoutTypeEnum.Simple Then
                selection = Layouts(SimplePageSize)(SelectedLayout).SimpleLayout()
            ElseIf LayoutType = LayoutTypeEnum.FullPage Then
                selection = New SimpleLayoutBlock()
                selection.RectangleWidth = PageW
                selection.RectangleHeight = PageH
            End If

            Dim cellH, cellW, x, y As Double
            cellH = selection.RectangleHeight
            cellW = selection.RectangleWidth
            x = 0
            y = 0
            Dim pageFilled As Boolean = False

            'Layout parameters
            Dim j As Integer
            For j = 0 To ImgList.Count - 1
                'Calculate the place for the image
                Dim mRect As RectangleF = New RectangleF(x * (cellW + PadX), _
                                                         y * (cellH + PadY + lblHeight), _
                                                         cellW, cellH)
                layBounds.Add(mRect)

                x += 1
                If x * (cellW + PadX) + cellW > PageW Then
                    x = 0
                    y += 1
                End If
                If y * (cellH + PadY + lblHeight) + cellH > PageH Then
                    'Store the layout
                    y = 0
                    ' layOnPage is set at the first page overflow: the number of images that fit
                    ' on one page.
                    If Not pageFilled Then layOnPage = j + 1
                    pageFilled = True
                End If
            Next
            'Should never append ?
            If Not pageFilled Then
                ' Every image fits on a single page.
                layOnPage = ImgList.Count
            End If
        Else
            GenerateSelectedLayout(Layouts(SelectedPageSize)(SelectedLayout))
        End If

        If AutoRotateMode Then AutoRotate()

        'Layout parameters
        Dim I As Integer
        For I = 0 To ImgList.Count - 1
            'Calculate the place for the image
            Dim mRect As RectangleF
            If LayoutType = LayoutTypeEnum.Simple OrElse LayoutType = LayoutTypeEnum.FullPage Then
                'Get the image bounds
                mRect = imgPlace(layBounds.Item(I), ImgList(I).Width, ImgList(I).Height)
                'AddLays  lblRects
                lblBounds.Add(lblPlace(layBounds.Item(I)))
            Else
                'Get the image bounds
                mRect = imgPlace(layBounds.Item(I Mod layBounds.Count), ImgList(I).Width, ImgList(I).Height)
                'AddLays  lblRects
                lblBounds.Add(lblPlace(layBounds.Item(I Mod layBounds.Count)))
            End If

            imgBounds.Add(mRect)
        Next

        'Adjust the rectangles to fit the page
        For I = 0 To imgBounds.Count - 1
            Dim mRect As RectangleF = imgBounds(I)
            mRect.X *= DPIX
            mRect.Y *= DPIY
            mRect.Width *= DPIX
            mRect.Height *= DPIY
            imgBounds(I) = mRect

            'Labels bounds
            If lblLoaded Then
                mRect = lblBounds(I)
                mRect.X *= DPIX
                mRect.Y *= DPIY
                mRect.Width *= DPIX
                mRect.Height *= DPIY
                lblBounds(I) = mRect
            End If
        Next
    End Sub
    Private Sub GenerateCurrentPage(ByVal index As Integer)
        Dim mGraph As Graphics
        Dim mImg As Bitmap = New Bitmap(DPIX * PageW, DPIY * PageH, Imaging.PixelFormat.Format24bppRgb)
        mGraph = Graphics.FromImage(mImg)
        mGraph.Clear(Color.White)

        'Place the images 
        If LayoutType = LayoutTypeEnum.Simple OrElse LayoutType = LayoutTypeEnum.FullPage Then
            Dim k As Integer
            ' Simple pages take layOnPage consecutive images. With 4 per page, page 2 draws images
            ' 8 to 11; indices past the list are skipped.
            For k = CurrentPage * layOnPage To (CurrentPage + 1) * layOnPage - 1
                If k <= ImgList.Count - 1 Then

                    'Draw label
                    If lblView Then
                        mGraph.DrawString(lblList(k), GenLblFont(DPIY), Brushes.Black, lblBounds.Item(k))
                    End If

                    If CropToFitMode Then
                        'Calculate the resulted rectangle
                        Dim newR As RectangleF = layBounds.Item(k)
                        newR.X = newR.X * DPIX
                        newR.Y = newR.Y * DPIY
                        newR.Width = newR.Width * DPIX
                        newR.Height = newR.Height * DPIY

                        'Calculate the restricted rectangle from the original image
                        Dim ratio As Double
                        Dim dif As Double
                        Dim imgR As RectangleF
                        If imgBounds.Item(k).Width = newR.Width Then
                            ratio = ImgList.Item(k).Width / imgBounds.Item(k).Width
                            dif = Math.Abs(imgBounds.Item(k).Height - newR.Height) / 2
                            imgR = New RectangleF(0, dif, newR.Width, newR.Height)
                        ElseIf imgBounds.Item(k).Height = newR.Height Then
                            ratio = ImgList.Item(k).Height / imgBounds.Item(k).Height
                            dif = Math.Abs(imgBounds.Item(k).Width - newR.Width) / 2
                            imgR = New RectangleF(dif, 0, newR.Width, newR.Height)
                        End If

                        imgR.X = imgR.X * ratio
                        imgR.Y = imgR.Y * ratio
                        imgR.Width = imgR.Width * ratio
                        imgR.Height = imgR.Height * ratio

                        'Draw the image
                        DrawImage(mGraph, ImgList.Item(k), newR, imgR)
                    End If

                    If BestFitMode Then
                        DrawImage(mGraph, ImgList.Item(k), imgBounds.Item(k))
                    End If
                End If
            Next
        Else
            Dim k As Integer
            ' Composite pages take one image per cell, layBounds.Count per page.
            For k = CurrentPage * layBounds.Count To (CurrentPage + 1) * layBounds.Count - 1
                If k < ImgList.Count Then

                    'Draw label
                    If lblView Then
                        mGraph.DrawString(lblList(k), GenLblFont(DPIY), Brushes.Black, lblBounds.Item(k))
                    End If

                    If CropToFitMode Then
                        'Calculate the resulted rectangle
                        Dim newR As RectangleF = layBounds.Item(k Mod layBounds.Count)
                        newR.X = newR.X * DPIX
                        newR.Y = newR.Y * DPIY
                        newR.Width = newR.Width * DPIX
                        newR.Height = newR.Height * DPIY

                        'Calculate the restricted rectangle from the original image
                        Dim ratio As Double
                        Dim dif As Double
                        Dim imgR As RectangleF
                        If imgBounds.Item(k).Width = newR.Width Then
                            ratio = ImgList.Item(k).Width / imgBounds.Item(k).Width
                            dif = Math.Abs(imgBounds.Item(k).Height - newR.Height) / 2
                            imgR = New RectangleF(0, dif, newR.Width, newR.Height)
                        ElseIf imgBounds.Item(k).Height = newR.Height Then
                            ratio = ImgList.Item(k).Height / imgBounds.Item(k).Height
                            dif = Math.Abs(imgBounds.Item(k).Width - newR.Width) / 2
                            imgR = New RectangleF(dif, 0, newR.Width, newR.Height)
                        End If

                        imgR.X = imgR.X * ratio
                        imgR.Y = imgR.Y * ratio
                        imgR.Width = imgR.Width * ratio
                        imgR.Height = imgR.Height * ratio

                        'Draw the image
                        DrawImage(mGraph, ImgList.Item(k), newR, imgR)
                    End If

                    If BestFitMode Then
                        DrawImage(mGraph, ImgList.Item(k), imgBounds.Item(k))
                    End If
                End If
            Next
        End If

        prnCurrentPage = mImg

    End Sub
    Private Sub tlbPrintToPrinter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlbPrintToPrinter.Click, tlbPrint.ButtonClick
        If dlgPrint.ShowDialog() = Windows.Forms.DialogResult.OK Then

            'Init the page count 
            CurrentPage = 0
            docPrint.PrinterSettings = dlgPrint.PrinterSettings
            docPrint.DefaultPageSettings.PrinterSettings = dlgPrint.PrinterSettings
            'Some explanation
            'The dialog is a exteded dialog and set the resolution
            'not to the desired values it still give the printer resolution

            'The resolution values given by the extended dialog represent
            'the step with which we can move in the coresponding direction
            Me.PrintFactor = docPrint.DefaultPageSettings.PrinterResolution.X / 96
            DPIX = docPrint.DefaultPageSettings.Bounds.Width / PageW
            DPIY = docPrint.DefaultPageSettings.Bounds.Height / PageH

            ' Print pages are rendered at 300 pixels per inch, so Letter becomes 2550x3300 pixels.
            ' PrintOnePage scales each page bitmap onto the paper.
            DPIX = 300
            DPIY = DPIX

            GeneratePrintPages()

            'Print the pages 
            docPrint.Print()
        End If
    End Sub

    'Fires up one time for each PrintPage page
    Private Sub PrintOnePage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) _
    Handles docPrint.PrintPage


        'Creates one page
        GenerateCurrentPage(CurrentPage)
        'Draw the result on the page
        DrawImage(e.Graphics, prnCurrentPage, e.PageBounds, prnCurrentPage.GetBounds(GraphicsUnit.Pixel))

        'Check if is the last page
        If CurrentPage >= imgPages.Count - 1 Then
            ' The last page is judged against imgPages from the latest preview build. The preview
            ' and GeneratePrintPages must therefore use the same layout and image list. With no
            ' pages (an empty list) the one blank page is the last.
            e.HasMorePages = False
        Else
            e.HasMorePages = True
            CurrentPage += 1
        End If

        ' The page bitmap is disposed after each page, and the collection is forced, so large
        ' print bitmaps do not pile up between pages.
        prnCurrentPage.Dispose()
        GC.Collect()
    End Sub

    Private Sub tlbPageSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlbPageSettings.Click
        dlgPageSetup.PageSettings = docPrint.DefaultPageSettings
        dlgPrint.UseEXDialog = True
        If dlgPageSetup.ShowDialog() = Windows.Forms.DialogResult.OK Then
            dlgPrint.PrinterSettings = dlgPageSetup.PrinterSettings

            Dim W, H As Double
            W = Me.PageW
            H = Me.PageH

            tlbPrint.HideDropDown()
            LoadPageSize()

            ' Regenerates only when the paper size changed. LoadPageSize has rebuilt the layout
            ' menu, so no item is checked and the click in ClickLayoutButton takes effect.
            If Not (Me.PageW = W AndAlso Me.PageH = H) Then
                If LayoutType = LayoutTypeEnum.Simple Then
                    'Smple layouts no longer fit
                    LayoutType = LayoutTypeEnum.FullPage
                    ClickLayoutButton(1000)
                Else
                    SelectLayout(0)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Scales the dialog font with the DPI. A dialog size of 8.25 gives 0.12 times DPI: 6 at 100%
    ''' preview and 36 at 300 DPI.
    ''' </summary>
    Private Function GenLblFont(ByVal DPI As Integer) As Font
        Return New Font(dlgFont.Font.FontFamily, dlgFont.Font.Size / 8.25 * fntBaseHeight * DPI, dlgFont.Font.Style, dlgFont.Font.Unit)
    End Function
    Private Sub tlbFont_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbFont.Click
        If dlgFont.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SelectLayout(SelectedLayout)
        End If
    End Sub
    Private Sub tlZoom_DropDownItemClicked(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tlbZoom.DropDownItemClicked

        Dim newZoom As Double
        Dim oldZoom As Double = ZoomFactor
        Dim item As ToolStripMenuItem = e.ClickedItem

        If Not item.Checked Then
            Dim i As Integer
            For i = 0 To tlbZoom.DropDownItems.Count - 1
                If tlbZoom.DropDownItems(i).GetType.Equals(GetType(ToolStripMenuItem)) Then
                    Dim item2 As ToolStripMenuItem = tlbZoom.DropDownItems(i)
                    item2.Checked = False
                End If
            Next
            item.Checked = True

            Dim indx As Integer = tlbZoom.DropDownItems.IndexOf(item)
            ' The index maps to designer order 25, 50, 100, 150, 200, 300 percent. Reordering the
            ' menu changes the zoom each item applies.
            Select Case indx
                Case 0
                    newZoom = 0.25
                Case 1
                    newZoom = 0.5
                Case 2
                    newZoom = 1
                Case 3
                    newZoom = 1.5
                Case 4
                    newZoom = 2
                Case 5
                    newZoom = 3
            End Select

            'Regenerate the page with adjusted DPI values
            'check if the zoom is actually modified
            If Not oldZoom = newZoom Then
                tlbZoom.HideDropDown()
                ZoomFactor = newZoom
                SelectLayout(SelectedLayout)
            End If
        End If

    End Sub
    ''' <summary>
    ''' A zoom value not in this list leaves every zoom item unchecked.
    ''' </summary>
    Private Sub CheckZoomMenu()
        mnuZoom25.Checked = (ZoomFactor = 0.25)
        mnuZoom50.Checked = (ZoomFactor = 0.5)
        mnuZoom100.Checked = (ZoomFactor = 1)
        mnuZoom150.Checked = (ZoomFactor = 1.5)
        mnuZoom200.Checked = (ZoomFactor = 2)
        mnuZoom300.Checked = (ZoomFactor = 3)
    End Sub

    ''' <summary>
    ''' Best fit and crop fit are mutually exclusive; selecting one clears the other.
    ''' </summary>
    Private Sub BestFitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbBestFit.Click
        If Not BestFitMode Then
            BestFitMode = True
            tlbCropFit.Checked = False
            CropToFitMode = False
            tlbBestFit.Checked = True
            SelectLayout(SelectedLayout)
        End If
    End Sub
    Private Sub CropFitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbCropFit.Click
        If Not CropToFitMode Then
            BestFitMode = False
            tlbBestFit.Checked = False
            CropToFitMode = True
            tlbCropFit.Checked = True
            SelectLayout(SelectedLayout)
        End If
    End Sub
    Private Sub tlbAutoRotateMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbAutoRotateMode.Click
        ' The menu item checks itself on click, so flipping the mode keeps the two in step.
        AutoRotateMode = Not AutoRotateMode
        SelectLayout(SelectedLayout)
    End Sub
    Private Sub tlbCM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbCM.Click
        tlbCM.Checked = True
        tlbInch.Checked = False
        ' Only the menu labels change; all layout geometry stays in inches.
        UnitFactor = kUnitFactorCM
        layToMenu(SelectedPageSize)
    End Sub
    Private Sub tlbInch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlbInch.Click
        tlbCM.Checked = False
        tlbInch.Checked = True
        UnitFactor = kUnitFactorInch
        layToMenu(SelectedPageSize)
    End Sub
    Private Sub tlbCheckLBL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlbCheckLBL.Click
        ' The button checks itself on click, and lblView follows its state.
        lblView = tlbCheckLBL.Checked
        SelectLayout(SelectedLayout)
    End Sub


    Public Event CloseClicked()
    Private Sub tlClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlbClose.Click
        RaiseEvent CloseClicked()
    End Sub
    Private Sub CPrint_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetMenusStates()
    End Sub
    Private Sub SetMenusStates()
        tlbBestFit.Checked = BestFitMode
        tlbCropFit.Checked = CropToFitMode
        tlbAutoRotateMode.Checked = AutoRotateMode

        tlbCheckLBL.Checked = lblView
        tlbCM.Checked = (UnitFactor = kUnitFactorCM)
        tlbInch.Checked = (UnitFactor = kUnitFactorInch)

        CheckZoomMenu()
    End Sub
    ''' <summary>
    ''' Runs only after pages have been generated at least once.
    ''' </summary>
    Private Sub CPrint_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        'Resize and re-place the Panels
        If Not imgPages Is Nothing Then ResizePlacePanels()
    End Sub





#End Region


#Region " Declarations "

    Public Property ShowProgressWindow() As Boolean
        Get
            Return _showProgress
        End Get
        Set(ByVal Value As Boolean)
            _showProgress = Value
        End Set
    End Property


    'Page Layout
    Private Enum LayoutTypeEnum As Integer
        ''' <summary>
        ''' Composite uses the page-group layouts, Simple uses the "s" grids, and FullPage places
        ''' one image per page.
        ''' </summary>
        Composite = 0
        Simple = 1
        FullPage = 2
    End Enum
    'Layout Selected type
    Private LayoutType As LayoutTypeEnum = LayoutTypeEnum.Composite
    'Simple Layout how many images per page
    Private layOnPage As Integer

    'Global page variables
    Private DPIX As Double = 50
    Private DPIY As Double = 50

    Private ZoomFactor As Double = 1
    Private UnitFactor As Double = kUnitFactorInch
    Private SelectedPageSize As String = "8x11"
    ''' <summary>
    ''' The Layouts key that holds the simple grid layouts.
    ''' </summary>
    Private SimplePageSize As String = "s"
    ''' <summary>
    ''' Page size in inches, after the landscape swap.
    ''' </summary>
    Private PageW As Double = 8
    Private PageH As Double = 11
    Private SelectedPage As Integer

    ''' <summary>
    ''' -1 means no layout has been generated yet.
    ''' </summary>
    Private SelectedLayout As Integer = -1

    Private ImgList As System.Collections.Generic.List(Of System.Drawing.Image)

    'Labels data
    Private lblList As System.Collections.Generic.List(Of String)
    ''' <summary>
    ''' Height in inches reserved for a caption under every cell.
    ''' </summary>
    Private lblHeight As Double = 0.2
    Private fntBaseHeight As Double = 0.12
    Private lblLoaded As Boolean = False
    Private lblView As Boolean = False

    'Best Fit Mode
    Private BestFitMode As Boolean = False
    Private BestFactor As Double 'This factor is use to adjust the padding with

    'Crop to fit mode 
    Private CropToFitMode As Boolean = True
    Private CropFactor As Double

    'AutoRotate image mode 
    Private AutoRotateMode As Boolean = True

    'Store the rotated property for each image
    'If the rotation did not desired afther autorotation 
    'is occured the initial state of its will be restored 
    Private Rotated As New Generic.List(Of Boolean)

    'Custom layouts
    Private Layouts As New Generic.Dictionary(Of String, Generic.List(Of LayoutDataStruct))

    'Layout data
    Private layBounds As System.Collections.Generic.List(Of System.Drawing.RectangleF)
    ''' <summary>
    ''' layBounds stays in inches. imgBounds and lblBounds are converted to pixels once DPIX and
    ''' DPIY are known.
    ''' </summary>
    Private imgBounds As System.Collections.Generic.List(Of System.Drawing.RectangleF)
    'To remember on which page to place the image
    Private imgPageNr As System.Collections.Generic.List(Of Integer)
    Private lblBounds As System.Collections.Generic.List(Of System.Drawing.RectangleF)
    'Contains the resulted images
    Private imgPages As System.Collections.Generic.List(Of System.Drawing.Image)

    'Contains the imgPages stored in a panel
    Private pnlPages As System.Collections.Generic.List(Of Panel)
    'Contains the shadow effect
    Private pnlShadows As System.Collections.Generic.List(Of Panel)

    ''' <summary>
    ''' The integer value of each member is passed to IS40_ResizeImage as uMode. Reordering or
    ''' inserting members changes which mode the native resizer receives.
    ''' </summary>
    Private Enum ResizeMode
        BoxFilter
        TriangleFilter
        HammingFilter
        GaussianFilter
        BellFilter
        BSplineFilter
        Cubic1Filter
        Cubic2Filter
        Lanczos3Filter
        MitchellFilter
        SincFilter
        HermiteFilter
        HanningFilter
        CatromFilter
        AreaAverageFastReductionOnly
        AreaAverageReductionOnly
        BilinearInterpolation
        BicubicInterpolation
        NearestNeighbor
    End Enum
    'This varible hold the current resize mode 
    Private _ResizeMode As ResizeMode = ResizeMode.MitchellFilter

    'Padding
    Private PadX As Double = 0
    Private PadY As Double = 0

    'Settings file
    Const kSettingsFile As String = "print.xml"

    ' Units factor
    Const kUnitFactorCM As Double = 2.54
    ''' <summary>
    ''' Multiplying inch sizes by 2.54 gives centimetres for the menu labels.
    ''' </summary>
    Const kUnitFactorInch As Double = 1

    Private curLayoutMenu As ToolStripMenuItem = Nothing
    ''' <summary>
    ''' This is a drop-down position, so its meaning depends on which page-size group is active when
    ''' it is read back.
    ''' </summary>
    Private curLayoutMenuIndex As Integer = 0
    'Printing variable
    Private CurrentPage As Integer
    Private PrintFactor As Double

    'Current page to print
    Private prnPages As System.Collections.Generic.List(Of System.Drawing.Image)
    Private prnCurrentPage As System.Drawing.Image

    'Printer settings
    Private pgSettings As System.Drawing.Printing.PageSettings = New System.Drawing.Printing.PageSettings
    'Formating
    Private _showProgress As Boolean = True

    'Registration flag
    Dim Registered As Boolean = False

#End Region

#Region " Draw Images "
    ''' <summary>
    ''' The image is resized to the target size in pixels and then drawn unscaled at the rectangle's
    ''' position.
    ''' </summary>
    Private Sub DrawImage(ByVal gr As Graphics, ByVal img As Image, ByVal dstRect As RectangleF)
        Dim dstImage As Image
        dstImage = ResizeImage(img, dstRect.Width, dstRect.Height, _ResizeMode)
        gr.DrawImage(dstImage, dstRect.X, dstRect.Y)
        dstImage.Dispose()
        ' The collection is forced to release the large temporary bitmaps promptly.
        GC.Collect()
    End Sub
    Private Sub DrawImage(ByVal gr As Graphics, ByVal img As Image, ByVal dstRect As RectangleF, _
    ByVal srcRect As RectangleF)

        ' The source window is clipped to the image edges before it is copied. For an 800x800
        ' image, the window (0,200,800,400) is copied as 800x400.
        Dim dstImage As Image = New Bitmap(Math.Min(srcRect.Width, img.Width - srcRect.X), _
            Math.Min(srcRect.Height, img.Height - srcRect.Y), Imaging.PixelFormat.Format24bppRgb)
        Dim dstGraphic As Graphics = Graphics.FromImage(dstImage)
        ' Drawn from a copy: under Mono's GDI+ a 24bpp bitmap that has been drawn from crashes a
        ' later RotateFlip, and AutoRotate and DeRotate turn the caller's images.
        Dim srcImage As Image = CType(img.Clone(), Image)
        dstGraphic.DrawImage(srcImage, New Rectangle(0, 0, dstImage.Width, dstImage.Height), _
        New Rectangle(srcRect.X, srcRect.Y, dstImage.Width, dstImage.Height), GraphicsUnit.Pixel)
        srcImage.Dispose()
        dstImage = ResizeImage(dstImage, dstRect.Width, dstRect.Height, _ResizeMode)
        gr.DrawImage(dstImage, dstRect.X, dstRect.Y, dstImage.Width, dstImage.Height)
        dstImage.Dispose()
        GC.Collect()
    End Sub
#End Region
#Region " Resize Mode "
    ''' <summary>
    ''' Separators are skipped, and clicking the already checked mode does nothing.
    ''' </summary>
    Private Sub mnuResizeMode_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
    Handles mnuResizeMode.DropDownItemClicked
        If Not GetType(ToolStripMenuItem) Is e.ClickedItem.GetType Then Exit Sub
        Dim item As ToolStripMenuItem = CType(e.ClickedItem, ToolStripMenuItem)
        If item.Checked Then Exit Sub

        Dim text As String = item.Text

        'Uncheck all othe resize mode
        Dim menu As ToolStripMenuItem
        For Each menu In Me.mnuResizeMode.DropDownItems
            If menu Is item Then
                menu.Checked = True
            Else
                menu.Checked = False
            End If
        Next

        'Select resize mode
        Me.SetResizeMode(text)

        'Hide drop down menu
        Me.tlbViewMode.HideDropDown()

        ' Lets the menu close on screen before the long regeneration starts.
        System.Windows.Forms.Application.DoEvents()

        SelectLayout(SelectedLayout)
    End Sub
    ''' <summary>
    ''' These names are what print.xml stores and what the resize menu items show. They must stay
    ''' identical to the strings in SetResizeMode and to the designer menu texts.
    ''' </summary>
    Private Function GetResizeModeName() As String
        Select Case _ResizeMode
            Case ResizeMode.BoxFilter
                Return "Box"
            Case ResizeMode.TriangleFilter
                Return "Triangle"
            Case ResizeMode.HammingFilter
                Return "Hamming"
            Case ResizeMode.GaussianFilter
                Return "Gaussian"
            Case ResizeMode.BellFilter
                Return "Bell"
            Case ResizeMode.BSplineFilter
                Return "B-Spline"
            Case ResizeMode.Cubic1Filter
                Return "Cubic1"
            Case ResizeMode.Cubic2Filter
                Return "Cubic2"
            Case ResizeMode.Lanczos3Filter
                Return "Lanczos3"
            Case ResizeMode.MitchellFilter
                Return "Mitchell"
            Case ResizeMode.SincFilter
                Return "Sinc"
            Case ResizeMode.HermiteFilter
                Return "Hermite"
            Case ResizeMode.HanningFilter
                Return "Hanning"
            Case ResizeMode.CatromFilter
                Return "Catrom"
            Case ResizeMode.AreaAverageFastReductionOnly
                Return "Area average (fast) reduction only"
            Case ResizeMode.AreaAverageReductionOnly
                Return "Area average reduction only"
            Case ResizeMode.BilinearInterpolation
                Return "Bilinear"
            Case ResizeMode.BicubicInterpolation
                Return "Bicubic"
            Case ResizeMode.NearestNeighbor
                Return "Nearest Neighbor"
            Case Else
                Return ("")
        End Select
    End Function
    ''' <summary>
    ''' Takes the name either from print.xml or from the clicked menu item's text. The menu item
    ''' whose text matches is checked and all others are cleared.
    ''' </summary>
    Private Sub SetResizeMode(ByVal mode As String)
        'Set reize mode for the rendering 
        Select Case mode
            Case "Box"
                _ResizeMode = ResizeMode.BoxFilter
            Case "Triangle"
                _ResizeMode = ResizeMode.TriangleFilter
            Case "Hamming"
                _ResizeMode = ResizeMode.HammingFilter
            Case "Gaussian"
                _ResizeMode = ResizeMode.GaussianFilter
            Case "Bell"
                _ResizeMode = ResizeMode.BellFilter
            Case "B-Spline"
                _ResizeMode = ResizeMode.BSplineFilter
            Case "Cubic1"
                _ResizeMode = ResizeMode.Cubic1Filter
            Case "Cubic2"
                _ResizeMode = ResizeMode.Cubic2Filter
            Case "Lanczos3"
                _ResizeMode = ResizeMode.Lanczos3Filter
            Case "Mitchell"
                _ResizeMode = ResizeMode.MitchellFilter
            Case "Sinc"
                _ResizeMode = ResizeMode.SincFilter
            Case "Hermite"
                _ResizeMode = ResizeMode.HermiteFilter
            Case "Hanning"
                _ResizeMode = ResizeMode.HanningFilter
            Case "Catrom"
                _ResizeMode = ResizeMode.CatromFilter
            Case "Area average (fast) reduction only"
                _ResizeMode = ResizeMode.AreaAverageFastReductionOnly
            Case "Area average reduction only"
                _ResizeMode = ResizeMode.AreaAverageReductionOnly
            Case "Bilinear"
                _ResizeMode = ResizeMode.BilinearInterpolation
            Case "Bicubic"
                _ResizeMode = ResizeMode.BicubicInterpolation
            Case "Nearest Neighbor"
                _ResizeMode = ResizeMode.NearestNeighbor
            ' An unknown name leaves _ResizeMode at its previous value.
            Case Else
                'There is no such resize mode
        End Select

        'Check the menu item which correspond to the given value if any
        Dim res As Boolean = False
        Dim menu As ToolStripMenuItem
        For Each menu In Me.mnuResizeMode.DropDownItems
            ' Option Compare Text makes this comparison case-insensitive, as are the Select Case
            ' above and the "true"/"false" checks in LoadState.
            If menu.Text = mode Then
                menu.Checked = True
                res = True
            Else
                menu.Checked = False
            End If
        Next

        'If the resize mode menu don't have such option
        'check the Mitchell mode as default
        If Not res Then
            Me.MitchellToolStripMenuItem.Checked = True
        End If
    End Sub
#End Region
#Region " Image Resize "
    Private Declare Sub IS40_Initialize Lib "_ISource40.dll" Alias "_IS40_Initialize" (ByVal pKey As String)
    Private Declare Function IS40_ResizeImage Lib "_ISource40.dll" Alias "_IS40_ResizeImage" (ByVal pImgSrc As IntPtr, ByVal uWidth As Integer, ByVal uHeight As Integer, ByVal uInRowStride As Integer, ByVal pImgDest As IntPtr, ByVal uOutWidth As Integer, ByVal uOutHeight As Integer, ByVal uOutRowStride As Integer, ByVal uComponentsPerPixel As Integer, ByVal uMode As Integer, ByVal uFlags As Integer) As Integer

    ''' <summary>
    ''' Returns Nothing when the native resize reports 0.
    ''' </summary>
    Private Function ResizeImage(ByVal img As Image, ByVal newWidth As Integer, ByVal newHeight As Integer, ByVal Mode As ResizeMode) As Image
        'Resize an image using current pring resize mode
        'Step 1 convert image to 24 bits per pixel
        'Step 2 lock the bits of the image
        'Step 3 apply the source
        'Step 4 unlock the bits
        'Step 5 resize resulted image to be miror of the pixels

        'Convert the image to 24bbp format
        Dim _img As Bitmap = Nothing
        ' The native call is given 3 components per pixel, so any other format is redrawn into a
        ' 24bpp copy first. That copy is disposed after the bits are unlocked.
        If Not img.PixelFormat = Imaging.PixelFormat.Format24bppRgb Then
            _img = New Bitmap(img.Width, img.Height, Imaging.PixelFormat.Format24bppRgb)
            Dim gr As Graphics = Graphics.FromImage(_img)
            gr.DrawImage(img, 0, 0)
            img = _img
        End If

        'Initial rectangle where to operate the resize
        Dim rect As Rectangle = New Rectangle(0, 0, img.Width, img.Height)
        Dim bitmapData As Imaging.BitmapData
        Dim scan0, outScan0 As IntPtr
        'Get the sie of the original picture line
        Dim rowStride As Integer

        'Lock the bitmap's bits.  
        bitmapData = CType(img, Bitmap).LockBits(rect, Imaging.ImageLockMode.ReadWrite, img.PixelFormat)
        ' The source stride comes from GDI+ and may include padding, so it is passed as is rather
        ' than computed from the width.
        rowStride = bitmapData.Stride
        Dim outRowStride As Integer

        'Get address of first line.
        scan0 = bitmapData.Scan0

        'Allocate the memory to store the resized image 
        ' GDI+ owns the destination bitmap and hands out its locked rows, so the native resizer
        ' writes into them and UnlockBits stores them; its Stride is the row length to pass.
        Dim outImg As Bitmap = New Bitmap(newWidth, newHeight, Imaging.PixelFormat.Format24bppRgb)
        Dim outData As Imaging.BitmapData = outImg.LockBits(New Rectangle(0, 0, newWidth, newHeight), Imaging.ImageLockMode.WriteOnly, outImg.PixelFormat)
        outRowStride = outData.Stride
        Dim res As Integer
        outScan0 = outData.Scan0
        'Apply the source to resize the image from the original using the selected method 
        res = IS40_ResizeImage(scan0, img.Width, img.Height, rowStride, outScan0, newWidth, newHeight, outRowStride, 3, Mode, 0)

        outImg.UnlockBits(outData)

        'Unlock the original bits
        CType(img, Bitmap).UnlockBits(bitmapData)
        Try
            If Not _img Is Nothing Then _img.Dispose()
        Catch
        End Try

        'Check result
        If res = 0 Then
            'Something was wrong and the image was not resized
            outImg.Dispose()
            Return Nothing
        End If

        Return outImg
    End Function

    ''' <summary>
    ''' The key is compared exactly, including case. Any other key leaves Registered unchanged.
    ''' </summary>
    Public Sub Register(ByVal Key As String)
        Dim license As String = "LICENSE-KEY-PLACEHOLDER"
        If String.Compare(license, Key, False) = 0 Then
            Registered = True
        End If
    End Sub

    Private Sub RegisterISourceDLL()
    End Sub

#End Region
#Region " Utility "
    ''' <summary>
    ''' The decimal separator is fixed to "." so print.xml reads and writes the same way regardless
    ''' of the user's locale.
    ''' </summary>
    Private Function GetFormatProvider() As System.Globalization.NumberFormatInfo
        Dim mNumberFormatInfo As New System.Globalization.NumberFormatInfo()
        mNumberFormatInfo.NumberDecimalSeparator = "." 'Use the point as decimal separator

        Return mNumberFormatInfo
    End Function
#End Region


End Class
