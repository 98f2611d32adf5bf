Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Threading
Imports BrisaLinCommon
Imports C1.C1Preview
Imports CalroMex
Imports Xunit

Public Class ReportTests

    ''' <summary>
    ''' Each row is pipe-separated, and the other tests bear out how the fields are used. The first
    ''' field set to True makes the row's description bold. The second field holds style flags such
    ''' as Highlight. The fourth field lands in column 0, and the fifth field's semicolon-separated
    ''' values fill the data columns. The first row becomes the bold header row.
    ''' </summary>
    Private Shared ReadOnly Rows() As String = {"False||-1|Description|2024;2025",
                                                "False|Highlight|-1|Revenue|10;20",
                                                "True||-1|Profit|5;6"}

    <Fact>
    Public Sub MakingAReportLoadsItsSettingsAndSaysTheProgramLogoIsMissing()
        WithSetting("MarginTop", "720",
                    Sub()
                        Dim report As ReportGrid = Nothing
                        ' Constructing the report must produce exactly one counted box, and the
                        ' report must still be flagged as not successfully loaded.
                        Assert.Equal(1, ClosingMessageBoxes(Sub() report = New ReportGrid(New ClsGlobal())))
                        Assert.False(report.SuccessfullyLoaded)
                        report.Grid = GridOf(Rows)
                        report.IsExporting = True
                        Dim doc As New C1PrintDocument()
                        ' MakeDoc returns an empty string when it has nothing to report; other
                        ' tests show it returns a message text otherwise.
                        Assert.Equal("", report.MakeDoc(doc))
                        ' The stored MarginTop of 720 comes through unchanged as a 720-twip
                        ' (half-inch) top margin, compared to six decimal places.
                        Assert.Equal(720, doc.PageLayouts.Default.PageSettings.TopMargin.ConvertUnit(UnitTypeEnum.Twip), 6)
                    End Sub)
    End Sub

    <Fact>
    Public Sub GridReportExportedHoldsTheHeaderAndTheGridFromColumn18()
        ' HiddenColumns = 17 keeps the earlier grid columns out of the printed table, so the table
        ' starts at the description column.
        Dim report As ReportGrid = Make(Function() New ReportGrid(New ClsGlobal()) With {
            .Grid = GridOf(Rows), .HiddenColumns = 17, .IsExporting = True,
            .ReportHeader = "Farm Profit", .OwnerName = "Owner", .FarmName = "Farm"})
        Dim doc As New C1PrintDocument()
        Assert.Equal("", report.MakeDoc(doc))

        ' When exporting, no page header is built; the title, owner and farm lines go into the
        ' body as its first child instead.
        Assert.Null(doc.PageLayouts.Default.PageHeader)
        Dim header As RenderObject = doc.Body.Children(0)
        Assert.Equal({"Farm Profit", "Owner", "Farm"}, {Text(header, 0, 0), Text(header, 1, 0), Text(header, 2, 0)})
        Dim table As RenderTable = CType(doc.Body.Children(1), RenderTable)
        Assert.Equal({"Description", "2024", "Revenue", "20"}, {Text(table, 0, 0), Text(table, 0, 1), Text(table, 1, 0), Text(table, 1, 2)})
        ' The widths match the stored defaults that SettingsTests checks: 4333 twips for the
        ' description column and 2000 for each data column.
        Assert.Equal({4333.0, 2000, 2000}, From i In {0, 1, 2} Select Math.Round(table.Cols(i).Size.ConvertUnit(UnitTypeEnum.Twip), 6))
        Assert.True(table.Cells(0, 1).RenderObject.Style.FontBold)
        Assert.False(table.Cells(1, 1).RenderObject.Style.FontBold)
        Assert.True(table.Cells(2, 0).RenderObject.Style.FontBold)
        Assert.Equal(AlignHorzEnum.Right, table.Cells(1, 2).Style.TextAlignHorz)
        Assert.Equal(AlignHorzEnum.Left, table.Cells(1, 0).Style.TextAlignHorz)
        ' The Highlight row's data cell gets the default highlight colour 13158600, which is
        ' RGB(200, 200, 200) (200 + 200·256 + 200·65536). Unflagged rows keep an empty back
        ' colour.
        Assert.Equal(Color.FromArgb(200, 200, 200).ToArgb(), table.Cells(1, 1).Style.BackColor.ToArgb())
        Assert.True(table.Cells(2, 1).Style.BackColor.IsEmpty)
    End Sub

    <Fact>
    Public Sub GridReportPrintedHasTheLogosInItsHeaderAndFooterAndMarginGuides()
        ' Without IsExporting, the title and logos move into the page header and footer, and the
        ' body holds only the grid.
        Dim report As PrintableGrid = Make(Function() New PrintableGrid() With {.Grid = GridOf(Rows), .ReportHeader = "Farm Profit"})
        Dim doc As New C1PrintDocument()
        Assert.Equal("", report.MakeDoc(doc))

        Dim layout As PageLayout = doc.PageLayouts.Default
        Dim header As RenderTable = CType(layout.PageHeader, RenderTable)
        Assert.Equal("Farm Profit", Text(header, 0, 0))
        Assert.Same(report.CompanyLogo, CType(header.Cells(0, 1).RenderObject, RenderImage).Image)
        ' The company logo spans all three rows of the header beside the title text.
        Assert.Equal(3, header.Cells(0, 1).SpanRows)
        ' The logo keeps its aspect ratio at the header's height less its 100-twip padding.
        Dim headerTwips As Double = header.CalcSize(New Unit(8, UnitTypeEnum.Inch), Unit.Auto).Height * 1440
        ' The expected width is twice the header's height less the padding, so the logo is taken
        ' as twice as wide as it is tall. For example, a 700-twip header gives about 1200 twips,
        ' within 3 twips either way. The factor of 1440 converts the measured height from inches
        ' to twips.
        Assert.InRange(header.Cols(1).Size.ConvertUnit(UnitTypeEnum.Twip), (headerTwips - 100) * 2 - 3, (headerTwips - 100) * 2 + 3)

        Dim footer As RenderTable = CType(layout.PageFooter, RenderTable)
        ' The footer's first cell carries the current month and year, formatted under the thread's
        ' current culture.
        Assert.Contains(Date.Now.ToString("MMM yyyy"), Text(footer, 0, 0))
        Assert.Same(report.ProgramLogo, CType(footer.Cells(0, 2).RenderObject, RenderImage).Image)

        ' The margin guides are drawn in the page layout's watermark as three dashed rectangles,
        ' so they sit behind the content.
        Dim guides As List(Of RenderObject) = CType(layout.Watermark, RenderArea).Children.ToList()
        Assert.Equal(3, guides.Count)
        Assert.All(guides, Sub(g) Assert.Equal(DashStyle.Dash, CType(g, RenderRectangle).Line.DashStyle))
        Assert.Equal(1, doc.Body.Children.Count)
    End Sub

    <Fact>
    Public Sub ChartReportDrawsBothPagesOfASector()
        Dim report As PrintableCharts = Make(Function() New PrintableCharts() With {.Grid = ChartGrid(DairyOrders), .HiddenColumns = 17, .SubCategoryID = 250})
        Dim doc As New C1PrintDocument()
        Dim titles As List(Of String) = Nothing
        ' MakeCharts fills titles with each chart's title in drawing order.
        Assert.Equal("", MakeCharts(report, doc, titles))

        ' Sector 250 gives Dairy titles: the first page is headed Financial and every later page
        ' Physical.
        Assert.Equal("Financial Farm Performance - Dairy", Text(doc.PageLayouts.FirstPage.PageHeader, 0, 0))
        Assert.Equal("Physical Farm Performance - Dairy", Text(doc.PageLayouts.Default.PageHeader, 0, 0))
        Assert.Equal({"Return on Capital", "Operating Profit", "Equity & Debt", "Return on Equity", "Operating Profit Per Hectare",
                      "Operating Profit Margin", "Milksolids per Hectare", "Milksolids Per Cow", "Consumed Feed Cost ($/tDM)",
                      "Pasture Dry Matter Harvested (tDM/Hectare)", "Feed Type Proportions"}, titles)
        ' Eleven titles split as six images in the first body child and five in the second.
        Assert.Equal({6, 5}, {ImageCount(doc.Body.Children(0)), ImageCount(doc.Body.Children(1))})
        ' Each group fits on a single page, so the first group starts and ends on page 0 and the
        ' second on page 1.
        Assert.Equal({0, 0, 1, 1}, {doc.Body.Children(0).FirstFragment.PageIndex, doc.Body.Children(0).LastFragment.PageIndex,
                                    doc.Body.Children(1).FirstFragment.PageIndex, doc.Body.Children(1).LastFragment.PageIndex})
    End Sub

    <Fact>
    Public Sub DotReportCentresThePictureOnALandscapePageAboveTheFooter()
        Dim picture As New Bitmap(800, 600)
        ' The 800 × 600 picture has a 4:3 shape, which the width check below relies on.
        Dim report As ReportDot = Make(Function() New ReportDot(New ClsGlobal()) With {.DotReportPicture = picture})
        Dim doc As New C1PrintDocument()
        Assert.Equal("", report.MakeDoc(doc))

        Dim ps As C1PageSettings = doc.PageLayouts.Default.PageSettings
        Assert.True(ps.Landscape)
        Dim footer As RenderTable = CType(doc.PageLayouts.Default.PageFooter, RenderTable)
        Assert.Contains(Date.Now.ToString("MMM yyyy"), Text(footer, 0, 1))
        Dim table As RenderTable = CType(doc.Body.Children(0), RenderTable)
        Assert.Same(picture, CType(table.Cells(0, 1).RenderObject, RenderImage).Image)
        Dim side As Double = table.Cols(0).Size.ConvertUnit(UnitTypeEnum.Twip)
        ' Equal side columns are what keep the picture centred horizontally.
        Assert.Equal(side, table.Cols(2).Size.ConvertUnit(UnitTypeEnum.Twip))
        ' The picture's row and the footer fill the page's height between the margins.
        Dim height As Double = table.Rows(0).Size.ConvertUnit(UnitTypeEnum.Twip)
        Dim printable As Double = ps.Height.ConvertUnit(UnitTypeEnum.Twip) - ps.TopMargin.ConvertUnit(UnitTypeEnum.Twip) - ps.BottomMargin.ConvertUnit(UnitTypeEnum.Twip)
        ' The tolerance of 20 twips absorbs rounding in the footer's measured height.
        Assert.InRange(height + footer.CalcSize(New Unit(10, UnitTypeEnum.Inch), Unit.Auto).Height * 1440, printable - 20, printable + 20)
        Dim width As Double = ps.Width.ConvertUnit(UnitTypeEnum.Twip) - ps.LeftMargin.ConvertUnit(UnitTypeEnum.Twip) - ps.RightMargin.ConvertUnit(UnitTypeEnum.Twip)
        ' The picture column's width is the row height scaled by 800/600. For example, a 6000-twip
        ' row gives 8000 twips, and the two side columns make up the rest of the printable width.
        Assert.InRange(2 * side + height / 600 * 800, width - 3, width + 3)

        ' A widescreen picture takes the whole width, its row the height that keeps its shape.
        report.DotReportPicture = New Bitmap(1920, 1080)
        ' The same document is reused, and the assertions at child 0 rely on MakeDoc rebuilding
        ' the body rather than appending to it.
        report.MakeDoc(doc)
        table = CType(doc.Body.Children(0), RenderTable)
        Assert.Equal(0, table.Cols(0).Size.ConvertUnit(UnitTypeEnum.Twip), 6)
        ' A 16:9 picture fits the width first. For example, a 14000-twip printable width gives a
        ' row of 7875 twips, and the side columns shrink to zero.
        Assert.InRange(table.Rows(0).Size.ConvertUnit(UnitTypeEnum.Twip), width / 1920 * 1080 - 3, width / 1920 * 1080 + 3)
    End Sub

    <Fact>
    Public Sub GridReportRowsWithCheckHeadersAndRowNumbers()
        ' Rows A and C carry the Summary flag, and row B carries none.
        Dim grid = GridOf("False||-1|Description|2024", "False|Summary|-1|A|1", "False||-1|B|2", "False|Summary,Highlight|-1|C|3")
        Dim report As ReportGrid = Make(Function() New ReportGrid(New ClsGlobal()) With {.Grid = grid, .IsExporting = True, .CheckHeaders = True})
        report.Formatting.RPShowRowNumbers = True
        Dim doc As New C1PrintDocument()
        report.MakeDoc(doc)
        Dim table As RenderObject = doc.Body.Children(1)
        ' With CheckHeaders on, only the Summary rows are printed, numbered in print order as two
        ' digits followed by three spaces, so C becomes 02.
        Assert.Equal({"Description", "01   A", "02   C"}, {Text(table, 0, 0), Text(table, 1, 0), Text(table, 2, 0)})
        ' The printed rows, then the 1-twip row that closes each page, with no empty rows between.
        Assert.Equal(4, CType(table, RenderTable).Rows.Count)

        report.CheckHeaders = False
        report.MakeDoc(doc)
        ' With CheckHeaders off, every row prints and is numbered, so B becomes 02 and C becomes
        ' 03.
        Assert.Equal({"02   B", "03   C"}, {Text(doc.Body.Children(1), 2, 0), Text(doc.Body.Children(1), 3, 0)})
    End Sub

    <Fact>
    Public Sub CashFlowAddsTheBankBalanceDates()
        ' There are fourteen data columns: a total, twelve months from Jul to Jun, and Next Year.
        Dim months As String = "Total;Jul;Aug;Sep;Oct;Nov;Dec;Jan;Feb;Mar;Apr;May;Jun;Next Year"
        Dim report As ReportGrid = Make(Function() New ReportGrid(New ClsGlobal()) With {
            .Grid = GridOf("False||-1|Description|" & months, "False||-1|Balance|" & months), .IsExporting = True, .ReportHeader = "Cash Flow"})
        report.Formatting.RPCashFlowMonth = 1
        report.Formatting.RPCashFlowDay = 28
        Dim doc As New C1PrintDocument()
        report.MakeDoc(doc)
        Dim table As RenderObject = doc.Body.Children(1)
        ' A bank-balance row is inserted at table row 2. With day 28, each month column gets the
        ' last day of the following month: Jul gives 31-Aug, Dec gives 31-Jan, Jan gives 28-Feb,
        ' and Jun gives 31-Jul. Total and Next Year keep their labels.
        Assert.Equal({"BANK BALANCE DATE", "Total", "31-Aug", "30-Sep", "31-Jan", "28-Feb", "31-Jul", "Next Year"},
                     {Text(table, 2, 0), Text(table, 2, 1), Text(table, 2, 2), Text(table, 2, 3), Text(table, 2, 7), Text(table, 2, 8), Text(table, 2, 13), Text(table, 2, 14)})

        report.Formatting.RPCashFlowDay = 14
        report.MakeDoc(doc)
        ' With day 14, the Jul column's date becomes 15-Aug.
        Assert.Equal("15-Aug", Text(doc.Body.Children(1), 2, 2))
    End Sub

    <Fact>
    Public Sub GridReportBorderStylesGiveTheirLines()
        Dim report As ReportGrid = Make(Function() New ReportGrid(New ClsGlobal()) With {.Grid = GridOf(Rows), .IsExporting = True})
        report.Formatting.RPTableLineWidth = 2
        Dim doc As New C1PrintDocument()
        ' Lines is the number of rectangles expected in the page overlay for each page-border
        ' style; -1 stands for no overlay at all under style 0.
        For Each border In {New With {.Style = 0, .Lines = -1}, New With {.Style = 1, .Lines = 1}, New With {.Style = 2, .Lines = 1},
                            New With {.Style = 3, .Lines = 2}, New With {.Style = 4, .Lines = 4}}
            report.Formatting.RPPageBorder = border.Style
            report.MakeDoc(doc)
            Dim overlay As RenderArea = CType(doc.PageLayouts.Default.Overlay, RenderArea)
            Assert.Equal(border.Lines, If(overlay Is Nothing, -1, overlay.Children.Count))
        Next

        Dim lines As Func(Of Lines, LineDef()) = Function(l) {l.Top, l.Bottom, l.Left, l.Right, l.Horz, l.Vert}
        ' Table is one digit each for the top, bottom, left, right, horizontal and vertical grid
        ' lines of the whole table, with 1 meaning the line is drawn. Header is the top and bottom
        ' lines of the header row group.
        For Each style In {New With {.Style = 0, .Table = "000000", .Header = "00"}, New With {.Style = 4, .Table = "001100", .Header = "11"},
                           New With {.Style = 7, .Table = "111111", .Header = "00"}, New With {.Style = 8, .Table = "111110", .Header = "00"},
                           New With {.Style = 10, .Table = "000000", .Header = "01"}}
            report.Formatting.RPTableBorder = style.Style
            report.MakeDoc(doc)
            Dim table As RenderTable = CType(doc.Body.Children(1), RenderTable)
            Assert.Equal(style.Table, String.Concat(From l In lines(table.Style.GridLines) Select If(l Is Nothing, "0", "1")))
            Dim header As Lines = table.RowGroups(0, 1).Style.GridLines
            Assert.Equal(style.Header, If(header.Top Is Nothing, "0", "1") & If(header.Bottom Is Nothing, "0", "1"))
            ' Every drawn table line takes RPTableLineWidth as points, so 2 gives "2pt".
            Assert.All(lines(table.Style.GridLines).Where(Function(l) l IsNot Nothing), Sub(l) Assert.Equal("2pt", l.Width))
        Next
    End Sub

    <Fact>
    Public Sub GridReportMarginGuidesAndPageFillFollowTheSettings()
        Dim report As ReportGrid = Make(Function() New ReportGrid(New ClsGlobal()) With {.Grid = GridOf(Rows), .IsExporting = True})
        report.Formatting.RPShowMargins = False
        Dim doc As New C1PrintDocument()
        report.MakeDoc(doc)
        ' Turning the margin guides off leaves the watermark area present but empty.
        Assert.Empty(CType(doc.PageLayouts.Default.Watermark, RenderArea).Children)

        ' The back colour is stored as an OLE colour value.
        report.Formatting.RPBackColor = ColorTranslator.ToOle(Color.LightYellow)
        report.MakeDoc(doc)
        ' With the guides still off, the only watermark child is the page fill rectangle.
        Dim fill As RenderRectangle = CType(doc.PageLayouts.Default.Watermark, RenderArea).Children.Single()
        Assert.Equal(Color.LightYellow.ToArgb(), fill.FillColor.ToArgb())
    End Sub

    <Fact>
    Public Sub ChartReportTitlesAndPhysicalChartsFollowTheSector()
        Dim titles As List(Of String) = Nothing
        Dim doc As New C1PrintDocument()
        ' Sector 252 gives Beef titles, starting with Return on Assets rather than Return on
        ' Capital.
        Dim beef As ReportCharts = Make(Function() New ReportCharts(New ClsGlobal()) With {.Grid = ChartGrid(BeefOrders), .HiddenColumns = 17, .IsExporting = True, .SubCategoryID = 252})
        Assert.Equal("", MakeCharts(beef, doc, titles))
        Assert.Equal("Return on Assets", titles(0))
        Assert.Equal(11, titles.Count)
        Assert.Equal(3, doc.Body.Children.Count)

        ' Dropping the physical charts removes five titles and one body child.
        beef.ShowPhysicalCharts = False
        Assert.Equal("", MakeCharts(beef, doc, titles))
        Assert.Equal(6, titles.Count)
        Assert.Equal(2, doc.Body.Children.Count)

        ' For Dairy without physical charts, the two milksolids charts still print, making eight
        ' titles, with the two milksolids images in the third body child.
        Dim dairy As ReportCharts = Make(Function() New ReportCharts(New ClsGlobal()) With {.Grid = ChartGrid(DairyOrders), .HiddenColumns = 17, .IsExporting = True, .SubCategoryID = 250, .ShowPhysicalCharts = False})
        Assert.Equal("", MakeCharts(dairy, doc, titles))
        Assert.Equal("Return on Capital", titles(0))
        Assert.Equal({"Milksolids per Hectare", "Milksolids Per Cow"}, titles.Skip(6))
        Assert.Equal(2, ImageCount(doc.Body.Children(2)))
    End Sub

    <Fact>
    Public Sub ChartReportScalesATooTallHeaderDownUntilCleanUp()
        WithSetting("HeaderFSize", "40",
                    Sub()
                        Dim report As ReportCharts = Make(Function() New ReportCharts(New ClsGlobal()) With {.Grid = ChartGrid(DairyOrders), .HiddenColumns = 17, .IsExporting = True, .SubCategoryID = 250})
                        Dim doc As New C1PrintDocument()
                        ' A 40-point header does not fit, so MakeDoc lowers the size and returns a
                        ' message that begins with this text rather than an empty string.
                        Assert.StartsWith("The font size of the header has been scaled down", report.MakeDoc(doc))
                        ' The lowered size is written back into Formatting, so it persists after
                        ' MakeDoc.
                        Assert.Equal(39, report.Formatting.RPHdrFontSize)
                        ' CleanUp restores the size that was loaded, 40, so it must run after
                        ' MakeDoc to undo the scaling.
                        report.CleanUp()
                        Assert.Equal(40, report.Formatting.RPHdrFontSize)
                    End Sub)
    End Sub

    <Fact>
    Public Sub ChartReportTitlesAreSpanishUnderMexicanSpanish()
        Dim before As CultureInfo = Thread.CurrentThread.CurrentUICulture
        ' Chart titles follow the UI culture, not the formatting culture.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("es-MX")
        Try
            Dim report As ReportCharts = Make(Function() New ReportCharts(New ClsGlobal()) With {.Grid = ChartGrid(DairyOrders), .HiddenColumns = 17, .IsExporting = True, .SubCategoryID = 250})
            Dim doc As New C1PrintDocument()
            Dim titles As List(Of String) = Nothing
            MakeCharts(report, doc, titles)
            Assert.Equal("Desempeño Financiero del Rancho - Lechería", Text(doc.Body.Children(0), 0, 0))
            Assert.Equal("Rendimiento sobre el Capital", titles(0))
            Assert.Equal("Proporciones por Tipo de Alimento", titles.Last())
        Finally
            ' Restoring the culture stops Spanish titles from leaking into later tests that run on
            ' the same thread.
            Thread.CurrentThread.CurrentUICulture = before
        End Try
    End Sub

End Class
