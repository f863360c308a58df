' Models one printed page: margins held in centimetres, a landscape flag, header and footer text,
' copy and range choices, and the printable area the printer reports. The edge methods turn
' margins into hundredths of an inch and widen them where the sheet runs past the printable area.
' GetPrintRectangle combines those edges with the page size. Orientation swaps which paper
' dimension and which offset each method reads, so SetLandscape and SetPrintArea change every
' later result. BuildPrintFields and BuildPrinterSettings turn the stored values into margin guide
' rectangles and into System.Drawing printer settings.
Namespace Printing
Partial Friend Class PageLayout
    Friend UnitScale As Single        'Hệ số chuyển đổi từ cm sang inches. (1cm = 0.393602 inches, 1 inches = 2.54 cm)
    Friend LeftMarginFactor As Single
    Friend TopMarginFactor As Single
    Friend RightMarginFactor As Single
    Friend BottomMarginFactor As Single
    Friend HeaderFactor As Single
    Friend FooterFactor As Single
    Private m_Landscape As Boolean
    Friend HeaderText As String
    Friend FooterText As String
    Friend HeaderList As String
    Friend FooterList As String
    
    Friend ColumnCount As Integer
    Friend SetupTabIndex As Integer
    Friend PrintFields As Hashtable
    Friend StartPageNumber As Integer
    Friend ShowBorders As Boolean
    Friend PrinterName As String
    Private m_PrintArea As System.Drawing.RectangleF
    Friend PrintRange As System.Drawing.Printing.PrintRange
    Friend XOffset As Single
    Friend YOffset As Single
    Friend FromPage As Integer
    Friend ToPage As Integer
    Friend Collate As Boolean
    Friend UseColor As Boolean
    Friend Copies As Integer
    ''' <summary>
    ''' The total page count that the header and footer codes print. The report sets it before it
    ''' draws a page.
    ''' </summary>
    Friend TotalPages As Integer

    ''' <summary>
    ''' The print area starts empty, so no edge adds an unprintable strip until SetPrintArea is
    ''' called. The default range CurrentPage is turned into Selection when printer settings are
    ''' built.
    ''' </summary>
    Public Sub New()
        Bootstrap.AppBootstrap.RegisterInstance(Me)
        ' This is 100 times the ratio in the comment above, so a factor in centimetres times
        ' UnitScale gives hundredths of an inch, the System.Drawing printing unit.
        UnitScale = 39.360268F
        LeftMarginFactor = 2.0F
        TopMarginFactor = 0.5F
        RightMarginFactor = 1.0F
        BottomMarginFactor = 1.0F
        HeaderFactor = 0.0F
        FooterFactor = 0.0F
        m_Landscape = False
        HeaderText = Resources2.StringTable.GetString(64206)
        FooterText = Resources2.StringTable.GetString(64226)
        HeaderList = ""
        FooterList = ""
        ColumnCount = 1
        SetupTabIndex = 0
        PrintFields = New Hashtable
        StartPageNumber = 1
        ShowBorders = False
        PrinterName = ""
        m_PrintArea = New System.Drawing.RectangleF
        PrintRange = System.Drawing.Printing.PrintRange.CurrentPage
        XOffset = 0.0F
        YOffset = 0.0F
        FromPage = 0
        ToPage = 0
        Collate = False
        UseColor = False
        Copies = 1
    End Sub

    ''' <summary>
    ''' With the default factor of 2 and no offset, the result is 2 × 39.360268 = 78.72.
    ''' </summary>
    Friend Function LeftEdge() As Single
        ' Which offset is added depends on IsLandscape, because the axes swap between the two
        ' orientations. IIf evaluates both branches, which is harmless here because they are plain
        ' fields.
        Return CSng(LeftMarginFactor * UnitScale + IIf(Reporting.Separators.ApplyOffset, IIf(IsLandscape(), YOffset, XOffset), 0))
    End Function

    Friend Function TopEdge() As Single
        Return CSng(TopMarginFactor * UnitScale + IIf(Reporting.Separators.ApplyOffset, IIf(IsLandscape(), XOffset, YOffset), 0))
    End Function

    Friend Function BottomEdge() As Single
        ' The margin is rounded to whole units before any strip is added. A factor of 1 gives
        ' CInt(39.36) = 39.
        Dim edge As Integer = CInt(RightMarginFactor * UnitScale)
        If IsLandscape() Then
            ' This adds the strip between the print area's edge and the sheet along the same paper
            ' axis. For example, portrait paper 850 wide with the area's Right at 830 gives 39 +
            ' 20 = 59. Nothing is added when the area is empty or reaches the sheet edge.
            If Not GetPrintArea().IsEmpty AndAlso GetPageHeight() - GetPrintArea().Bottom > 0 Then
                edge = CInt(edge + (GetPageHeight() - GetPrintArea().Bottom))
            End If
        Else
            If Not GetPrintArea().IsEmpty AndAlso GetPageHeight() - GetPrintArea().Right > 0 Then
                edge = CInt(edge + (GetPageHeight() - GetPrintArea().Right))
            End If
        End If
        Return edge
    End Function

    Friend Function RightEdge() As Single
        Dim edge As Integer = CInt(BottomMarginFactor * UnitScale)
        If IsLandscape() Then
            If Not GetPrintArea().IsEmpty AndAlso GetPageWidth() - GetPrintArea().Right > 0 Then
                edge = CInt(edge + (GetPageWidth() - GetPrintArea().Right))
            End If
        Else
            If Not GetPrintArea().IsEmpty AndAlso GetPageWidth() - GetPrintArea().Bottom > 0 Then
                edge = CInt(edge + (GetPageWidth() - GetPrintArea().Bottom))
            End If
        End If
        Return edge
    End Function

    ''' <summary>
    ''' Unlike LeftEdge and TopEdge, this adds the orientation's offset without checking
    ''' ApplyOffset.
    ''' </summary>
    Friend Function HeaderEdge() As Single
        Dim edge As Integer = CInt(HeaderFactor * UnitScale)
        If IsLandscape() Then
            edge = CInt(edge + XOffset)
        Else
            edge = CInt(edge + YOffset)
        End If
        Return edge
    End Function

    ''' <summary>
    ''' What the header and footer codes add to a 1-based page number: with the start number
    ''' (StartPageNumber) at 5, page 1 prints as 5.
    ''' </summary>
    Friend ReadOnly Property PageNumberOffset() As Integer
        Get
            Return StartPageNumber - 1
        End Get
    End Property

    Friend Function GetFooterMargin() As Single
        Return FooterFactor * UnitScale
    End Function

    ''' <summary>
    ''' Combines the two edges that bound the Y axis of GetPrintRectangle.
    ''' </summary>
    Friend Function GetTotalWidth() As Single
        Return TopEdge() + RightEdge()
    End Function

    ''' <summary>
    ''' Combines the two edges that bound the X axis of GetPrintRectangle.
    ''' </summary>
    Friend Function GetTotalHeight() As Single
        Return LeftEdge() + BottomEdge()
    End Function

    Public Function IsLandscape() As Boolean
        Return m_Landscape
    End Function

    ''' <summary>
    ''' Nothing is cached, so every later edge, size or rectangle call reads the new orientation.
    ''' PrintFields is a stored result and keeps its old guides until BuildPrintFields runs again.
    ''' </summary>
    Public Sub SetLandscape(ByVal value As Boolean)
        m_Landscape = value
    End Sub

    ''' <summary>
    ''' Height and width come from the opposite paper dimensions depending on IsLandscape. Every edge
    ''' and guide calculation below depends on this swap.
    ''' </summary>
    Public Function GetPageHeight() As Integer
        If IsLandscape() Then
            Return AppCore.AppState.CurrentPaperSize.Height
        Else
            Return AppCore.AppState.CurrentPaperSize.Width
        End If
    End Function

    Public Function GetPageWidth() As Integer
        If IsLandscape() Then
            Return AppCore.AppState.CurrentPaperSize.Width
        Else
            Return AppCore.AppState.CurrentPaperSize.Height
        End If
    End Function

    Public Function GetPageSize() As Size
        If IsLandscape() Then
            Return New Size(AppCore.AppState.CurrentPaperSize.Height, AppCore.AppState.CurrentPaperSize.Width)
        Else
            Return New Size(AppCore.AppState.CurrentPaperSize.Width, AppCore.AppState.CurrentPaperSize.Height)
        End If
    End Function

    ''' <summary>
    ''' In this class, the "height" methods measure along the rectangle's X axis. For portrait 850 ×
    ''' 1100 paper with an empty area and no offsets, the width is 850 − (78.72 + 39) = 732 and the
    ''' height is 1100 − (19.68 + 39) = 1041.
    ''' </summary>
    Public Function GetPrintRectangle() As Rectangle
        Return New Rectangle(CInt(LeftEdge()), CInt(TopEdge()), CInt(GetPageHeight() - GetTotalHeight()), CInt(GetPageWidth() - GetTotalWidth()))
    End Function

    Friend Sub BuildPrintFields()
        Try
            Dim fields As New Hashtable
            Dim area As RectangleF
            Dim pageHeight As Integer
            Dim pageWidth As Integer
            Dim position As Integer
            ' Values come from the shared print options in AppState, not from this instance's
            ' fields.
            With AppCore.AppState.CurrentPrintOptions
                area = .GetPrintArea()
                ' An empty print area (no printer chosen yet) stands for the whole sheet, as in the edges.
                If area.IsEmpty Then area = New RectangleF(0, 0, AppCore.AppState.CurrentPaperSize.Width, AppCore.AppState.CurrentPaperSize.Height)
                pageHeight = .GetPageHeight()
                pageWidth = .GetPageWidth()
                ' Each guide is 4 units thick and starts one unit before its line, so it covers
                ' position − 1 to position + 2. Horizontal guides run the full page height, and
                ' vertical ones the full page width.
                position = CInt(.HeaderFactor * .UnitScale + IIf(.IsLandscape(), area.Left, area.Top))
                fields.Add(Resources2.StringTable.GetString(64290), New Rectangle(0, position - 1, pageHeight, 4))
                ' With BottomMarginFactor 1 and area.Bottom at 1100, this guide sits at CInt(1100
                ' − 39.36 + 20) = 1081, so 20 units below the bottom-margin guide built further
                ' down.
                position = CInt(-.BottomMarginFactor * .UnitScale + 20 + IIf(.IsLandscape(), area.Right, area.Bottom))
                fields.Add(Resources2.StringTable.GetString(64306), New Rectangle(0, position - 1, pageHeight, 4))
                position = CInt(.LeftMarginFactor * .UnitScale + IIf(.IsLandscape(), area.Top, area.Left))
                fields.Add(Resources2.StringTable.GetString(64322), New Rectangle(position - 1, 0, 4, pageWidth))
                position = CInt(-.RightMarginFactor * .UnitScale + IIf(.IsLandscape(), area.Bottom, area.Right))
                fields.Add(Resources2.StringTable.GetString(64346), New Rectangle(position - 1, 0, 4, pageWidth))
                position = CInt(.TopMarginFactor * .UnitScale + IIf(.IsLandscape(), area.Left, area.Top))
                fields.Add(Resources2.StringTable.GetString(64372), New Rectangle(0, position - 1, pageHeight, 4))
                position = CInt(-.BottomMarginFactor * .UnitScale + IIf(.IsLandscape(), area.Right, area.Bottom))
                fields.Add(Resources2.StringTable.GetString(64394), New Rectangle(0, position - 1, pageHeight, 4))
            End With
            ' The new table replaces PrintFields only after all six guides were added. If
            ' Hashtable.Add throws, for example on two equal key strings, the error is logged and
            ' the old guides stay.
            AppCore.AppState.CurrentPrintOptions.PrintFields = fields
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(64422), "")
        End Try
    End Sub

    Friend Function GetPrintArea() As RectangleF
        Return m_PrintArea
    End Function

    Friend Sub SetPrintArea(ByVal value As RectangleF)
        m_PrintArea = value
    End Sub

    Friend Function BuildPrinterSettings() As System.Drawing.Printing.PrinterSettings
        Dim settings As New System.Drawing.Printing.PrinterSettings
        With settings
            .PrinterName = PrinterName
            .Collate = Collate
            ' CShort throws an OverflowException above 32767 copies, and that exception leaves
            ' this method.
            .Copies = CShort(Copies)
            ' Mono's PrinterSettings takes no CurrentPage: the current page goes as Selection, which the
            ' print dialog and the report read as the current page too.
            .PrintRange = If(PrintRange = System.Drawing.Printing.PrintRange.CurrentPage, System.Drawing.Printing.PrintRange.Selection, PrintRange)
            ' The page bounds are copied whatever range was chosen. Both stay 0 unless set
            ' elsewhere.
            .FromPage = FromPage
            .ToPage = ToPage
        End With
        Return settings
    End Function

End Class
End Namespace
