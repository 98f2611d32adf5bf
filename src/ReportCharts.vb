' Builds a chart report for a farm-performance grid on A4 pages. MakeDoc sets up a page header
' (title, owner, farm and logo), a footer and a watermark, then fills one table of financial
' charts and, depending on the sub category and the physical-charts flag, a second table of
' physical charts. Each chart comes from SetChart, which takes the grid rows whose order value in
' column 7 falls in a range and loads them into the single shared _chart. The chart is then
' captured as an image straight away, so every SetChart must be followed by GetImage before the
' next SetChart. When the footer measures too tall or a chart table splits across pages, MakeDoc
' lowers the footer or header font size by one in moFormatObj and returns a message instead of an
' empty string; CleanUp puts both sizes back to the values saved in the constructor.
Option Explicit On
Imports System.Collections.Generic
Imports BrisaLinCommon
Imports C1.C1Report
Imports C1.C1Preview
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Public Class ReportCharts
    Inherits Report

    ''' <summary>
    ''' Sub-category IDs that SubCategoryID is compared against to pick the second-page charts and
    ''' the header suffix; the default of -1 matches none of them.
    ''' </summary>
    Private Const _dairyCategoryIdConstant As Integer = 250
    Private Const _sheepCategoryIdConstant As Integer = 251
    Private Const _beefCategoryIdConstant As Integer = 252
    Private Const _otherCategoryIdConstant As Integer = 253
    Private Const _totalCategoryIdConstant As Integer = 254

    Private _orderColumnNumber As Integer = -1
    ''' <summary>
    ''' Sub category chosen by the caller; while it is -1 the title gets no suffix and, with
    ''' physical charts on, the second table is added empty.
    ''' </summary>
    Private _subCategoryID As Integer = -1
    ''' <summary>
    ''' When False, dairy keeps only its two milksolids charts on the second table and the other
    ''' categories get no second table at all.
    ''' </summary>
    Private _showPhysicalCharts As Boolean = True
    ''' <summary>
    ''' Must be True together with the format's RPShowMargins option for the dashed layout guides to
    ''' be drawn.
    ''' </summary>
    Private _allowMargins As Boolean
    ''' <summary>
    ''' Captured at construction so CleanUp can undo the one-point reductions MakeDoc makes to the
    ''' header and footer fonts.
    ''' </summary>
    Private _initialHeaderFontSize As Integer
    Private _initialFooterFontSize As Integer
    ''' <summary>
    ''' Series palette; SetChart starts at index 1, so entries 1 to 4 colour series and entry 0 is
    ''' not picked by it.
    ''' </summary>
    Private _colors() As Color
    ''' <summary>
    ''' Grid column where chart data starts, set to HiddenColumns + 2 at the start of MakeDoc and
    ''' read by SetChart, so SetChart relies on MakeDoc having set it first.
    ''' </summary>
    Private _firstDataColumnNumber As Integer
    ''' <summary>
    ''' One chart object reused for every chart; each SetChart call overwrites all of its settings
    ''' and data.
    ''' </summary>
    Private _chart As New Chart(Chart.ChartTypeEnum.BarChart_Column)

    Public Sub New(ByRef glob As ClsGlobal)
        MyBase.New(glob)
        _initialHeaderFontSize = Formatting.RPHdrFontSize
        _initialFooterFontSize = Formatting.RPFtrFontSize
        _colors = New Color() {Color.FromArgb(0, 0, 0), ColorTranslator.FromOle(3604654), _
                                ColorTranslator.FromOle(939236), ColorTranslator.FromOle(2076896), Color.FromArgb(45, 199, 78)}
    End Sub

    Public Overrides Function MakeDoc(ByVal doc As C1PrintDocument) As String
        ' Set first because every SetChart call below indexes the grid from this column.
        _firstDataColumnNumber = HiddenColumns + 2

        doc.Clear()
        doc.Style.Font = New Font("Arial", 8)

        ' A4 portrait with margins in twips (1440 per inch): 500 top and bottom, 1000 left, 400
        ' right; this layout becomes the first-page layout and is cloned for later pages.
        Dim pl As New C1.C1Preview.PageLayout
        pl.PageSettings = New C1PageSettings()
        pl.PageSettings.Landscape = False
        pl.PageSettings.PaperKind = PaperKind.A4
        pl.PageSettings.TopMargin = New Unit(500, UnitTypeEnum.Twips)
        pl.PageSettings.BottomMargin = New Unit(500, UnitTypeEnum.Twips)
        pl.PageSettings.LeftMargin = New Unit(1000, UnitTypeEnum.Twips)
        pl.PageSettings.RightMargin = New Unit(400, UnitTypeEnum.Twips)

        'Add a table to hold the header
        Dim headerTable As New RenderTable
        Dim headerText As New RenderText
        ' Bold and Italic are separate flag bits, so adding them gives the same style as combining
        ' them, and neither gives 0, the regular style.
        headerText.Style.Font = New Font(moFormatObj.RPHdrFontName, moFormatObj.RPHdrFontSize, _
                                    If(moFormatObj.RPHdrFontBold, FontStyle.Bold, 0) + _
                                    If(moFormatObj.RPHdrFontItalic, FontStyle.Italic, 0), _
                                    GraphicsUnit.Point)
        headerText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPHdrColor)
        ' Row 0 holds the page-1 title; the clone made for later pages replaces only this cell's
        ' text.
        headerText.Text = (GetPageHeader(1))
        headerTable.Cells(0, 0).RenderObject = headerText
        headerText = New RenderText
        ' Owner and farm rows use the header font two points smaller than the title.
        headerText.Style.Font = New Font(moFormatObj.RPHdrFontName, moFormatObj.RPHdrFontSize - 2, _
                                    If(moFormatObj.RPHdrFontBold, FontStyle.Bold, 0) + _
                                    If(moFormatObj.RPHdrFontItalic, FontStyle.Italic, 0), _
                                    GraphicsUnit.Point)
        headerText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPHdrColor)
        headerText.Text = OwnerName
        headerTable.Cells(1, 0).RenderObject = headerText
        headerText = New RenderText
        headerText.Style.Font = New Font(moFormatObj.RPHdrFontName, moFormatObj.RPHdrFontSize - 2, _
                                    If(moFormatObj.RPHdrFontBold, FontStyle.Bold, 0) + _
                                    If(moFormatObj.RPHdrFontItalic, FontStyle.Italic, 0), _
                                    GraphicsUnit.Point)
        headerText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPHdrColor)
        headerText.Text = FarmName
        headerTable.Cells(2, 0).RenderObject = headerText
        headerTable.Style.GridLines.All = Nothing
        headerTable.Style.Borders.All = Nothing
        headerTable.Style.Padding.Bottom = New Unit(100, UnitTypeEnum.Twips)
        doc.Body.Children.Add(headerTable)
        ' The table sits in the body while it is measured against the width between the left and
        ' right margins; HeaderHeight is later read as inches when it is converted to twips. When
        ' exporting it is never removed, so the header prints as ordinary body content instead of
        ' as a page header.
        HeaderHeight = headerTable.CalcSize(New Unit(doc.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips) - doc.PageLayout.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twips) - doc.PageLayout.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twips), UnitTypeEnum.Twips), Unit.Auto).Height
        'Now, we save the header as a page layout to be used for the first page
        If Not IsExporting Then
            ' Taken back out of the body so it appears only as the page header of pl.
            doc.Body.Children.Remove(headerTable)
            Dim headerImage = New RenderImage
            headerImage.Image = PicCoLogo
            headerTable.Cells(0, 1).RenderObject = headerImage
            ' Scales the logo to the header height less the 100-twip bottom padding while keeping
            ' its aspect ratio. For example, a 1-inch header gives 1340 twips, and a logo of 200
            ' by 100 pixels at 15 twips per pixel is 3000 by 1500 twips, so the width is 1340 /
            ' 1500 * 3000 = 2680 twips.
            Dim logoWidth As Integer = ((New Unit(HeaderHeight, UnitTypeEnum.Inch).ConvertUnit(
                                     UnitTypeEnum.Twips) - 100) /
                                    Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsY(
                                        PicCoLogo.Height)) * Microsoft.VisualBasic.Compatibility.VB6.PixelsToTwipsX(PicCoLogo.Width)
            ' Caps the logo column at 42% of the space between the margins; on A4 that is about
            ' (11906 - 1000 - 400) * 0.42 ≈ 4412 twips, so the 2680 from the example above is
            ' kept.
            Dim maxLogoWidth As Integer = ((pl.PageSettings.Width.ConvertUnit(
                                            UnitTypeEnum.Twips) - pl.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twips)) * 0.42)
            Dim logoColumnWidth As Integer = Math.Min(logoWidth, maxLogoWidth)
            headerTable.Cols(1).Size = New Unit(logoColumnWidth, UnitTypeEnum.Twips)
            ' The logo spans all three text rows on the right.
            headerTable.Cells(0, 1).SpanRows = 3
            pl.PageHeader = headerTable
        End If

        'Add a table to hold the footer
        If Not IsExporting Then
            Dim footerTable = New RenderTable
            Dim footerText = New RenderText
            footerText.Style.Font = New Font(moFormatObj.RPFtrFontName, moFormatObj.RPFtrFontSize, _
                        If(moFormatObj.RPFtrFontBold, FontStyle.Bold, 0) + _
                        If(moFormatObj.RPFtrFontItalic, FontStyle.Italic, 0), GraphicsUnit.Point)
            footerText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPFtrColor)
            ' Date and time of generation, fixed when the document is built.
            footerText.Text = Date.Now.ToString("dddd d MMM yyyy  HH:mm")
            footerTable.Cells(0, 0).RenderObject = footerText
            footerTable.Cells(0, 0).RenderObject.Style.TextAlignVert = CType(moFormatObj.RPFtrAlignment, AlignVertEnum)
            footerText = New RenderText
            footerText.Style.Font = New Font(moFormatObj.RPFtrFontName, moFormatObj.RPFtrFontSize, _
                                        If(moFormatObj.RPFtrFontBold, FontStyle.Bold, 0) + _
                                        If(moFormatObj.RPFtrFontItalic, FontStyle.Italic, 0), GraphicsUnit.Point)
            footerText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPFtrColor)
            ' [PageNo] is filled in on each page by the preview engine; the starting number is set
            ' on the chart table further down.
            If (Not moFormatObj.RPFtrPageNumber Is Nothing) Then
                footerText.Text = "Page [PageNo]"
            Else
                footerText.Text = ""
            End If
            footerTable.Cells(0, 1).RenderObject = footerText
            footerTable.Cells(0, 1).RenderObject.Style.TextAlignVert = CType(moFormatObj.RPFtrAlignment, AlignVertEnum)

            Dim footerImage As New RenderImage
            footerImage.Image = PicRedSky
            footerTable.Cells(0, 2).RenderObject = footerImage
            ' Narrow 14-point column for the footer image on the right.
            footerTable.Cols(2).Size = New Unit(14, UnitTypeEnum.Point)
            footerTable.Style.GridLines.All = Nothing
            footerTable.Style.Borders.All = Nothing
            footerTable.Style.Padding.Top = New Unit(100, UnitTypeEnum.Twips)
            doc.Body.Children.Add(footerTable)
            FooterHeight = footerTable.CalcSize(New Unit(doc.PageLayout.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips) - doc.PageLayout.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twips) - doc.PageLayout.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twips), UnitTypeEnum.Twips), Unit.Auto).Height
            ' Measured the same way as the header, then removed so it appears only in the page
            ' footer.
            doc.Body.Children.Remove(footerTable)
            pl.PageFooter = footerTable
            ' Returns early with a non-empty message and the document only partly built; the
            ' smaller footer font stays in moFormatObj until CleanUp restores it, so a later
            ' MakeDoc call measures again at the new size.
            If FooterHeight > 187 Then 'Footer is too high for the page, scale the font down by 1
                moFormatObj.RPFtrFontSize -= 1
                MakeDoc = "The font size of the footer has been scaled down for this report so the page layout is fitted to the page." & _
                          Environment.NewLine & "Once you have finished with this report, the previous value of your footer font size will be restored."
                Exit Function
            End If
        End If

        ' We create a watermark -- a transparent RenderArea containing
        ' the page border.
        Dim ra As New RenderArea
        ' Full-page area used as the layout's watermark, so whatever it holds is drawn on every
        ' page that uses this layout or its clone.
        ra.Width = doc.PageLayout.PageSettings.Width
        ra.Height = doc.PageLayout.PageSettings.Height
        ra.X = Unit.Empty
        ra.Y = Unit.Empty

        ' Three dashed guide rectangles, each as wide as the space between the margins: the header
        ' band (header height less its 100-twip padding), the body band (page height less both
        ' margins, the header and the footer), and the footer band (footer height less 100 twips).
        If Me.AllowMargins AndAlso moFormatObj.RPShowMargins Then
            Dim rect As New RenderRectangle(pl.PageSettings.LeftMargin, _
                                            pl.PageSettings.TopMargin, _
                                            New Unit(pl.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twips), UnitTypeEnum.Twips), _
                                            New Unit(New Unit(HeaderHeight, UnitTypeEnum.Inch).ConvertUnit(UnitTypeEnum.Twips) - 100, UnitTypeEnum.Twips), _
                                            New LineDef("1pt", Color.Black, DashStyle.Dash))
            ra.Children.Add(rect)

            rect = New RenderRectangle(pl.PageSettings.LeftMargin, _
                                       New Unit(100, UnitTypeEnum.Twips), _
                                       New Unit(pl.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twips), UnitTypeEnum.Twips), _
                                       New Unit(pl.PageSettings.Height.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.TopMargin.ConvertUnit(UnitTypeEnum.Twips) - _
                                                pl.PageSettings.BottomMargin.ConvertUnit(UnitTypeEnum.Twips) - _
                                                New Unit(HeaderHeight, UnitTypeEnum.Inch).ConvertUnit(UnitTypeEnum.Twips) - _
                                                New Unit(FooterHeight, UnitTypeEnum.Inch).ConvertUnit(UnitTypeEnum.Twips), UnitTypeEnum.Twips), _
                                       New LineDef("1pt", Color.Black, DashStyle.Dash))
            ra.Children.Add(rect)

            rect = New RenderRectangle(pl.PageSettings.LeftMargin, _
                                       New Unit(100, UnitTypeEnum.Twips), _
                                       New Unit(pl.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twips) - pl.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twips), UnitTypeEnum.Twips), _
                                       New Unit(New Unit(FooterHeight, UnitTypeEnum.Inch).ConvertUnit(UnitTypeEnum.Twips) - 100, UnitTypeEnum.Twips), _
                                       New LineDef("1pt", Color.Black, DashStyle.Dash))
            ra.Children.Add(rect)

            ' ZOrder is set by position, which works because these three are always the first
            ' children added to ra.
            ra.Children(0).ZOrder = 100
            ra.Children(1).ZOrder = 100
            ra.Children(2).ZOrder = 100
        End If
        ' A non-white background colour adds a full-page filled rectangle; with white, nothing is
        ' added.
        If ColorTranslator.FromOle(moFormatObj.RPBackColor) <> Color.White Then
            Dim br As New RenderRectangle(pl.PageSettings.Width, pl.PageSettings.Height, Nothing, ColorTranslator.FromOle(moFormatObj.RPBackColor))
            ra.Children.Add(br)
            br.X = Unit.Empty
            br.Y = Unit.Empty
        End If

        pl.Watermark = ra

        ' Finally, we add the page layout to the document.
        doc.PageLayouts.FirstPage = pl

        'additional pagelayout for normal page
        If Not IsExporting Then
            ' Pages after the first use a clone carrying the page-2 title; when exporting there is
            ' no page header to change, so only FirstPage is set.
            Dim pl2 As C1.C1Preview.PageLayout
            pl2 = pl.Clone()
            ' PageHeader is the headerTable built above, and its cell (0,0) holds the title
            ' RenderText, which is why both casts hold.
            CType(CType(pl2.PageHeader, C1.C1Preview.RenderTable).Cells(0, 0).RenderObject, C1.C1Preview.RenderText).Text = GetPageHeader(2)
            doc.PageLayouts.Default = pl2
        End If

        ' Table of page-1 charts in three rows and two columns.
        Dim t As New RenderTable

        ' Starts page numbering at the format's page number when one is set; the footer shows
        ' "Page [PageNo]" only in that same case.
        If Not moFormatObj.RPFtrPageNumber Is Nothing Then
            t.PageNumberingChange = New PageNumberingChange(PageNumberingChangeModeEnum.[Set], CInt(moFormatObj.RPFtrPageNumber))
        End If

        'Add the charts
        If _subCategoryID = _dairyCategoryIdConstant Then
            SetChart(0, 9, "Return on Capital", 1, False, True, False, False, Chart.ChartSizeEnum.Square)
        Else
            SetChart(0, 9, "Return on Assets", 1, False, True, False, False, Chart.ChartSizeEnum.Square)
        End If
        ' The image must be taken before the next SetChart call, because that call reconfigures
        ' the same _chart. Square charts are rendered at 400 by 350 pixels, and wide ones at 800
        ' by 350 spanning both columns.
        t.Cells(0, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
        SetChart(10, 19, "Operating Profit", 1, False, False, True, False, Chart.ChartSizeEnum.Square)
        t.Cells(1, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
        SetChart(20, 29, "Equity & Debt", 2, True, True, False, True, Chart.ChartSizeEnum.Square)
        t.Cells(2, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
        SetChart(30, 39, "Return on Equity", 1, False, True, False, False, Chart.ChartSizeEnum.Square)
        t.Cells(0, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
        SetChart(40, 49, "Operating Profit Per Hectare", 1, False, False, True, False, Chart.ChartSizeEnum.Square)
        t.Cells(1, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
        SetChart(50, 59, "Operating Profit Margin", 1, False, True, False, False, Chart.ChartSizeEnum.Square)
        t.Cells(2, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
        ' 50 twips of padding on every side of each cell keeps the chart images apart.
        t.CellStyle.Padding.Top = New Unit(50, UnitTypeEnum.Twips)
        t.CellStyle.Padding.Bottom = New Unit(50, UnitTypeEnum.Twips)
        t.CellStyle.Padding.Left = New Unit(50, UnitTypeEnum.Twips)
        t.CellStyle.Padding.Right = New Unit(50, UnitTypeEnum.Twips)
        doc.Body.Children.Add(t)
        ' Establish the first RenderTable 
        Dim t1 = t
        '*****************Page 2******************'

        If _subCategoryID = _dairyCategoryIdConstant Then 'Dairy
            ' t is replaced here, while the page-1 table stays reachable as t1 for the page-split
            ' check after Generate.
            t = New RenderTable
            ' With physical charts off, dairy keeps only these two charts, both in row 0.
            SetChart(60, 69, "Milksolids per Hectare", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
            t.Cells(0, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
            SetChart(90, 99, "Milksolids Per Cow", 2, True, False, False, True, Chart.ChartSizeEnum.Square)
            t.Cells(0, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
            If _showPhysicalCharts Then
                ' Wide chart in row 1 that spans both columns; dairy also draws on order ranges 80
                ' to 109, which the other categories do not use.
                SetChart(70, 79, "Consumed Feed Cost ($/tDM)", 3, False, False, True, True, Chart.ChartSizeEnum.Wide)
                t.Cells(1, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(800, 350)))
                t.Cells(1, 0).SpanCols = 2
                SetChart(80, 89, "Pasture Dry Matter Harvested (tDM/Hectare)", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
                t.Cells(2, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                SetChart(100, 109, "Feed Type Proportions", 3, True, True, False, True, Chart.ChartSizeEnum.Square)
                t.Cells(2, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
            End If
            t.CellStyle.Padding.Top = New Unit(50, UnitTypeEnum.Twips)
            t.CellStyle.Padding.Bottom = New Unit(50, UnitTypeEnum.Twips)
            t.CellStyle.Padding.Left = New Unit(50, UnitTypeEnum.Twips)
            t.CellStyle.Padding.Right = New Unit(50, UnitTypeEnum.Twips)
            doc.Body.Children.Add(t)

        ElseIf _showPhysicalCharts Then 'Other sub categories
            ' Non-dairy categories use two-value order ranges, except the wide value chart, which
            ' covers 140 to 151. A sub category that matches none of the four cases, such as the
            ' default -1, still adds an empty table.
            t = New RenderTable
            Select Case _subCategoryID
                Case _beefCategoryIdConstant
                    SetChart(40, 41, "Operating Profit per Hectare", 1, False, False, True, False, Chart.ChartSizeEnum.Square)
                    t.Cells(0, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(120, 121, "Beef Kgs Produced per DSE", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
                    t.Cells(1, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(140, 151, "Beef Value per Kg & Cost of Production per Kg", 2, False, False, False, True, Chart.ChartSizeEnum.Wide)
                    t.Cells(2, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(800, 350)))
                    t.Cells(2, 0).SpanCols = 2
                    SetChart(60, 61, "Beef Kgs Produced per Hectare", 1, False, False, False, True, Chart.ChartSizeEnum.Square)
                    t.Cells(0, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(130, 131, "DSE per Person", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
                    t.Cells(1, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                Case _sheepCategoryIdConstant
                    SetChart(40, 41, "Operating Profit per Hectare", 1, False, False, True, False, Chart.ChartSizeEnum.Square)
                    t.Cells(0, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(120, 121, "Lamb Kgs Produced per DSE", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
                    t.Cells(1, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(140, 151, "Lamb Value per Kg & Cost of Production per Kg", 2, False, False, False, True, Chart.ChartSizeEnum.Wide)
                    t.Cells(2, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(800, 350)))
                    t.Cells(2, 0).SpanCols = 2
                    SetChart(60, 61, "Lamb & Wool Kgs Produced per Hectare", 2, True, False, False, True, Chart.ChartSizeEnum.Square)
                    t.Cells(0, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(130, 131, "DSE per Person", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
                    t.Cells(1, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                Case _otherCategoryIdConstant
                    SetChart(40, 41, "Operating Profit per Hectare", 1, False, False, True, False, Chart.ChartSizeEnum.Square)
                    t.Cells(0, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(120, 121, "Wool Kgs Produced per DSE", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
                    t.Cells(1, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(140, 151, "Wool Value per Kg & Cost of Production per Kg", 2, False, False, False, True, Chart.ChartSizeEnum.Wide)
                    t.Cells(2, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(800, 350)))
                    t.Cells(2, 0).SpanCols = 2
                    SetChart(60, 61, "Wool Kgs Produced per Hectare", 1, False, False, False, True, Chart.ChartSizeEnum.Square)
                    t.Cells(0, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                    SetChart(130, 131, "DSE per Person", 1, False, False, False, False, Chart.ChartSizeEnum.Square)
                    t.Cells(1, 1).RenderObject = New RenderImage(_chart.GetImage(New Size(400, 350)))
                Case _totalCategoryIdConstant
                    ' Total shows three wide charts stacked in column 0 and nothing in column 1.
                    SetChart(60, 61, "Fertiliser & Pasture Renovation per Hectare", 1, False, False, False, True, Chart.ChartSizeEnum.Wide)
                    t.Cells(0, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(800, 350)))
                    SetChart(70, 71, "Pasture Dry Matter Harvested per Hectare", 1, False, False, False, True, Chart.ChartSizeEnum.Wide)
                    t.Cells(1, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(800, 350)))
                    SetChart(80, 81, "Total Kgs of Product Produced per Hectare", 1, False, False, False, True, Chart.ChartSizeEnum.Wide)
                    t.Cells(2, 0).RenderObject = New RenderImage(_chart.GetImage(New Size(800, 350)))
            End Select
            t.CellStyle.Padding.Top = New Unit(50, UnitTypeEnum.Twips)
            t.CellStyle.Padding.Bottom = New Unit(50, UnitTypeEnum.Twips)
            t.CellStyle.Padding.Left = New Unit(50, UnitTypeEnum.Twips)
            t.CellStyle.Padding.Right = New Unit(50, UnitTypeEnum.Twips)
            doc.Body.Children.Add(t)

        End If

        'Actually render the document.
        doc.Generate()

        ' A table whose first and last fragments are on different pages has been split. When the
        ' second-page block was skipped, t is still the page-1 table, so both tests check the same
        ' table.
        If t1.FirstFragment.PageIndex <> t1.LastFragment.PageIndex OrElse _
            t.FirstFragment.PageIndex <> t.LastFragment.PageIndex Then 'Find out if the contents of the char table is broken up

            ' The report spans multiple pages: scale font size by 1
            moFormatObj.RPHdrFontSize -= 1
            ' Only one point is taken off per call; the message tells the caller that the layout
            ' was changed and that the old size returns at CleanUp.
            MakeDoc = "The font size of the header has been scaled down for this report so the page layout is fitted to the page." & _
                      Environment.NewLine & "Once you have finished with this report, the previous value of your header font size will be restored."
        Else
            ' An empty string tells the caller the report fits without changes.
            MakeDoc = ""
        End If
    End Function

    ''' <summary>
    ''' Restores both font sizes captured in the constructor, undoing any reductions MakeDoc made on
    ''' this or earlier calls.
    ''' </summary>
    Public Overrides Sub CleanUp()
        MyBase.CleanUp()
        moFormatObj.RPHdrFontSize = _initialHeaderFontSize
        moFormatObj.RPFtrFontSize = _initialFooterFontSize
    End Sub

    ''' <summary>
    ''' Loads one chart into _chart: the heading row plus each grid row whose column 7 value lies
    ''' between lowOrder and highOrder inclusive become the data, and each matching row's column 18
    ''' text becomes its series label; seriesCount has to equal the number of matching rows.
    ''' </summary>
    Private Sub SetChart(lowOrder As Integer, highOrder As Integer, title As String, seriesCount As Integer, _
                         stacked As Boolean, isPercent As Boolean, isCurrency As Boolean, _
                         drawLegend As Boolean, size As Chart.ChartSizeEnum)
        ' VB array bounds are inclusive, so this holds seriesCount + 1 rows and one column per
        ' grid column from the first data column to the last. Row 0 takes the grid's heading row
        ' and rows 1..seriesCount take the matching data rows. More matching rows than seriesCount
        ' overflows the array.
        Dim values(seriesCount, Grid.Cols - _firstDataColumnNumber - 1) As String
        Dim seriesOptions As New ArrayList
        Dim seriesIndex As Integer
        'Set the data values and series options
        title = TranslationHelper.TranslateIfNecessary(title)
        seriesIndex = 0
        For rowIndex = 0 To Grid.Rows - 1
            ' And binds tighter than Or, so row 0 is always taken and other rows need lowOrder <=
            ' column 7 <= highOrder. For example, SetChart(20, 29, ...) with rows ordered 20 and
            ' 21 fills data rows 1 and 2, which matches a seriesCount of 2.
            If rowIndex = 0 Or Grid.ValueMatrix(rowIndex, 7) >= lowOrder And Grid.ValueMatrix(rowIndex, 7) <= highOrder Then
                For colIndex = _firstDataColumnNumber To Grid.Cols - 1
                    If rowIndex = 0 Then
                        ' The heading row keeps its text as the category labels, while data rows
                        ' pass through mvCheckVal and are stored as the text of the resulting
                        ' number.
                        values(seriesIndex, colIndex - _firstDataColumnNumber) = Grid.TextMatrix(rowIndex, colIndex)
                    Else
                        values(seriesIndex, colIndex - _firstDataColumnNumber) = mvCheckVal(Grid.TextMatrix(rowIndex, colIndex))
                    End If
                Next colIndex
                seriesIndex += 1
            End If
        Next rowIndex

        ' Starts at 1, so series colours come from _colors(1) upward in the same row order as the
        ' data rows; rows ordered 20 and 21 get _colors(1) and _colors(2).
        seriesIndex = 1
        Dim so As SeriesOption
        For rowIndex = 0 To Grid.Rows - 1
            If Grid.ValueMatrix(rowIndex, 7) >= lowOrder And Grid.ValueMatrix(rowIndex, 7) <= highOrder Then
                so = New SeriesOption
                so.Color = _colors(seriesIndex)
                so.Label = Grid.TextMatrix(rowIndex, 18)
                seriesOptions.Add(so)
                seriesIndex += 1
            End If
        Next rowIndex

        ' Every chart property is overwritten here, so no setting carries over from the previous
        ' chart.
        With _chart
            .ChartSize = size
            .Title = title
            .IsPercentage = isPercent
            .IsCurrency = isCurrency
            .Stacked = stacked
            .DrawLegend = drawLegend
            .ChartData = values
            .SeriesOptions = seriesOptions
        End With
    End Sub

    ''' <summary>
    ''' Turns grid cell text into a number for charting; the result starts at 0.
    ''' </summary>
    Private Shared Function mvCheckVal(ByVal avVal As String) As Double
        mvCheckVal = 0

        On Error Resume Next
        If avVal.EndsWith("%") Then
            ' Drops the last two characters before calling Val, so "45 %" gives 45; Val reads the
            ' leading number and ignores any text after it.
            mvCheckVal = Val(avVal.Substring(0, avVal.Length - 2).Trim)
            Return mvCheckVal
        ElseIf avVal = "" Then
            mvCheckVal = 0
            Return mvCheckVal
        Else
            ' Any other text is converted to Double by the implicit conversion on return.
            Return avVal
        End If
    End Function

    ''' <summary>
    ''' Page 1 gets the financial title and any other page number gets the physical one; a suffix is
    ''' added only for the five known IDs, so the default of -1 leaves the base title with its
    ''' trailing space.
    ''' </summary>
    Private Function GetPageHeader(pageNumber As Integer) As String
        Dim pageTitle As String = String.Empty
        'First set the main pageTitle according to the page number
        If pageNumber = 1 Then
            pageTitle = "Financial Farm Performance "
        Else
            pageTitle = "Physical Farm Performance "
        End If

        Select Case _subCategoryID
            Case _dairyCategoryIdConstant
                pageTitle += "- Dairy"
            Case _sheepCategoryIdConstant
                pageTitle += "- Sheep"
            Case _beefCategoryIdConstant
                pageTitle += "- Beef"
            Case _otherCategoryIdConstant
                pageTitle += "- Other"
            Case _totalCategoryIdConstant
                pageTitle += "- Total"
        End Select

        ' The whole title, suffix included, is translated as a single string.
        Return TranslationHelper.TranslateIfNecessary(pageTitle)
    End Function

#Region "Properties"
    Public Property OrderColumnNumber() As Integer
        Get
            Return _orderColumnNumber
        End Get
        Set(value As Integer)
            _orderColumnNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Decides both which charts MakeDoc draws and the header suffix, so it has to be set before
    ''' MakeDoc runs.
    ''' </summary>
    Public Property SubCategoryID() As Integer
        Get
            Return _subCategoryID
        End Get
        Set(value As Integer)
            _subCategoryID = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True, so physical charts are drawn unless the caller turns them off.
    ''' </summary>
    Public Property ShowPhysicalCharts() As Boolean
        Get
            Return _showPhysicalCharts
        End Get
        Set(value As Boolean)
            _showPhysicalCharts = value
        End Set
    End Property

    ''' <summary>
    ''' Has no effect unless the format's RPShowMargins option is also on.
    ''' </summary>
    Public Property AllowMargins() As Boolean
        Get
            Return _allowMargins
        End Get
        Set(value As Boolean)
            _allowMargins = value
        End Set
    End Property

#End Region

End Class
