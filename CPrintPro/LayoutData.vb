Namespace Global.General

    ''' <summary>
    ''' One block of equal cells in a composite layout, in inches: its top-left corner, the cell
    ''' size, the number of cells and how many of them go on one line.
    ''' </summary>
    Public Structure LayoutBlock
        Public X As Double
        Public Y As Double
        Public RectangleWidth As Double
        Public RectangleHeight As Double
        Public ImageNumber As Integer
        Public ImagesPerLine As Integer
    End Structure

    ''' <summary>
    ''' The cell size, in inches, of a simple grid layout.
    ''' </summary>
    Public Structure SimpleLayoutBlock
        Public RectangleWidth As Double
        Public RectangleHeight As Double
    End Structure

    ''' <summary>
    ''' One line of layout.txt, fields separated by spaces, numbers with "." as decimal separator.
    ''' A simple grid is "s W H"; a composite layout is the page-size key "WxH" followed by six
    ''' numbers per block: X Y W H count perLine.
    ''' </summary>
    Public Structure LayoutDataStruct
        Public PageSize As String
        Public IsSimpleLayout As Boolean
        Public LayoutSet As List(Of LayoutBlock)
        Private mSimple As SimpleLayoutBlock

        Public ReadOnly Property SimpleLayout() As SimpleLayoutBlock
            Get
                Return mSimple
            End Get
        End Property

        Public Sub New(ByVal line As String)
            Dim f() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim n(f.Length - 1) As Double
            For i As Integer = 1 To f.Length - 1
                n(i) = Double.Parse(f(i), Globalization.CultureInfo.InvariantCulture)
            Next
            PageSize = f(0)
            IsSimpleLayout = (PageSize = "s")
            LayoutSet = New List(Of LayoutBlock)
            If IsSimpleLayout Then
                mSimple.RectangleWidth = n(1)
                mSimple.RectangleHeight = n(2)
            Else
                For i As Integer = 1 To f.Length - 6 Step 6
                    Dim b As LayoutBlock
                    b.X = n(i)
                    b.Y = n(i + 1)
                    b.RectangleWidth = n(i + 2)
                    b.RectangleHeight = n(i + 3)
                    b.ImageNumber = CInt(n(i + 4))
                    b.ImagesPerLine = CInt(n(i + 5))
                    LayoutSet.Add(b)
                Next
            End If
        End Sub
    End Structure

End Namespace
