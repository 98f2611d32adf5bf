' Turns the rows of a flex grid into a printable C1PrintDocument, taking page size, margins,
' fonts, colours, borders and column widths from the inherited format object. MakeDoc first builds
' the page layout: a header table with the report title, owner name, farm name and logo, and a
' footer table with the print time, page number and an image. It also adds a full-page watermark
' area and an optional border overlay. It measures the header and footer heights so the margin
' guides and the page border can sit between them. It then copies grid cells from the start column
' onward into one render table, and can keep only the heading row and "Summary" rows. For a "Cash
' Flow" header it appends a bank balance date row. Setting HiddenColumns moves the first copied
' grid column, so it has to be set before MakeDoc runs.
Imports System.Data.SqlClient
Imports C1.Win.C1Preview
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid.Classic
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Drawing
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Public Class ReportGrid
	Inherits Report

	''' <summary>
	''' Printed as the first header line. MakeDoc compares it with "Cash Flow" exactly to decide
	''' whether the bank balance date row is appended.
	''' </summary>
	Private _reportHeader As String = ""
	''' <summary>
	''' Held only for the Monthly property; nothing in MakeDoc's layout reads it.
	''' </summary>
	Private _monthly As Boolean
	''' <summary>
	''' Index of the first grid column copied into the report table. The default of 18 equals the
	''' default of 17 hidden columns plus one, and the HiddenColumns setter keeps the two in step.
	''' </summary>
	Private _startColumn As Integer = 18
	''' <summary>
	''' When True, MakeDoc prints only grid row 0 and the rows whose column 2 text contains
	''' "Summary", packed together with no gaps.
	''' </summary>
	Private _checkHeaders As Boolean

	Private Enum FooterAlignment
		Top
		Center
		Bottom
	End Enum
	''' <summary>
	''' Zero-based, so Jan is 0 and Dec is 11. MakeDoc parses a month heading into this enum and
	''' adds offsets to it, then turns the result back into a name with Enum.GetName.
	''' </summary>
	Private Enum Months
		Jan
		Feb
		Mar
		Apr
		May
		Jun
		Jul
		Aug
		Sep
		Oct
		Nov
		Dec
	End Enum
	''' <summary>
	''' Compared with the numeric RPPageBorder setting, so the order of members fixes the codes: 0
	''' is no border and 4 is a full box.
	''' </summary>
	Private Enum PageBorderStyle
		None
		Bottom
		Top
		BottomAndTop
		Box
	End Enum
	''' <summary>
	''' Matched by number against RPTableBorder (0 to 10), so reordering the members changes which
	''' lines a stored setting draws.
	''' </summary>
	Private Enum TableBorderStyle
		None
		Bottom
		Top
		TopBottom
		Box
		Columns
		ColTopBottom
		All
		BoxRows
		BoxColumns
		BelowHeader
	End Enum

	''' <summary>
	''' Passes the shared global object to the Report base; this class sets no state of its own
	''' here.
	''' </summary>
	Public Sub New(ByRef glob As BrisaLinCommon.ClsGlobal)
		MyBase.New(glob)
	End Sub

	''' <summary>
	''' Rebuilds the whole document on each call: the page layout, with its header, footer,
	''' watermark and overlay, and then a single body table of grid data. Every path returns an
	''' empty string.
	''' </summary>
	Public Overrides Function MakeDoc(ByVal doc As C1PrintDocument) As String

		Dim x, y As Integer
		' -1 marks the value as unset. Assigning it through the overridden property also moves
		' _startColumn to 18.
		If HiddenColumns = -1 Then
			HiddenColumns = 17
		End If
		' Clearing first stops a second call from stacking a second copy of the body onto the
		' document.
		doc.Clear()
		doc.Style.Font = New Font("Arial", 8)
		Dim PageLayout1 As New PageLayout
		PageLayout1.PageSettings = New C1.C1Preview.C1PageSettings
		' A setting of 1 means landscape and any other value means portrait. All four margins are
		' given in twips.
		PageLayout1.PageSettings.Landscape = (moFormatObj.RPOrientation = 1)
		PageLayout1.PageSettings.PaperKind = moFormatObj.RPPageSize
		PageLayout1.PageSettings.TopMargin = New C1.C1Preview.Unit(moFormatObj.RPMarginTop, UnitTypeEnum.Twip)
		PageLayout1.PageSettings.BottomMargin = New C1.C1Preview.Unit(moFormatObj.RPMarginBottom, UnitTypeEnum.Twip)
		PageLayout1.PageSettings.LeftMargin = New C1.C1Preview.Unit(moFormatObj.RPMarginLeft, UnitTypeEnum.Twip)
		PageLayout1.PageSettings.RightMargin = New C1.C1Preview.Unit(moFormatObj.RPMarginRight, UnitTypeEnum.Twip)

		Dim mTextHead, lText As C1.C1Preview.RenderText
		Dim opic As C1.C1Preview.RenderImage
		Dim otbl As New C1.C1Preview.RenderTable
		Dim regArea As C1.C1Preview.RenderArea
		Dim rct As C1.C1Preview.RenderRectangle

		mTextHead = New C1.C1Preview.RenderText
		' Bold and italic are combined by adding the two flags. FontStyle.Regular is zero, so an
		' unset flag adds nothing.
		mTextHead.Style.Font = New Font(moFormatObj.RPHdrFontName, moFormatObj.RPHdrFontSize, If(moFormatObj.RPHdrFontBold, FontStyle.Bold, FontStyle.Regular) + If(moFormatObj.RPHdrFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
		mTextHead.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPHdrColor)
		mTextHead.Style.WordWrap = False
		mTextHead.Text = _reportHeader
		' The header table holds the title in row 0, the owner name in row 1 and the farm name in
		' row 2, all in column 0; column 1 is left for the logo.
		otbl.Cells(0, 0).RenderObject = mTextHead


		mTextHead = New C1.C1Preview.RenderText
		' The two name lines use a font two points smaller than the title.
		mTextHead.Style.Font = New Font(moFormatObj.RPHdrFontName, moFormatObj.RPHdrFontSize - 2, If(moFormatObj.RPHdrFontBold, FontStyle.Bold, FontStyle.Regular) + If(moFormatObj.RPHdrFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
		mTextHead.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPHdrColor)
		mTextHead.Style.WordWrap = False
		mTextHead.Text = OwnerName
		otbl.Cells(1, 0).RenderObject = mTextHead

		mTextHead = New C1.C1Preview.RenderText
		mTextHead.Style.Font = New Font(moFormatObj.RPHdrFontName, moFormatObj.RPHdrFontSize - 2, If(moFormatObj.RPHdrFontBold, FontStyle.Bold, FontStyle.Regular) + If(moFormatObj.RPHdrFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
		mTextHead.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPHdrColor)
		mTextHead.Style.WordWrap = False
		mTextHead.Text = FarmName
		otbl.Cells(2, 0).RenderObject = mTextHead

		otbl.Style.GridLines.All = Nothing
		otbl.Style.Borders.All = Nothing
		otbl.Style.Padding.Bottom = New C1.C1Preview.Unit(100, C1.C1Preview.UnitTypeEnum.Twip)
		' Bottom padding on the title cell, taken from the header margin setting, opens the gap
		' between the title and the name lines.
		otbl.Cells(0, 0).CellStyle.Padding.Bottom = New C1.C1Preview.Unit(moFormatObj.RPMarginHeader, C1.C1Preview.UnitTypeEnum.Twip)

		' The table goes into the body only so that CalcSize can measure it at the printable
		' width, which is page width minus the left and right margins. Later code reads the
		' measured height as inches.
		doc.Body.Children.Add(otbl)
		HeaderHeight = otbl.CalcSize(New C1.C1Preview.Unit(PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip), C1.C1Preview.UnitTypeEnum.Twip), Unit.Auto).Height
		' When exporting, the header table stays in the body as the first content and no page
		' header or logo is used; otherwise the table is moved into the page header.
		If Not IsExporting Then

			doc.Body.Children.Remove(otbl)
			opic = New C1.C1Preview.RenderImage
			opic.Image = PicCoLogo
			otbl.Cells(0, 1).RenderObject = opic
			' Scales the logo so its height fills the header height less 100 twips, keeping its
			' aspect ratio. Example: a 1-inch header is 1440 twips, less 100 gives 1340; a logo of
			' 100 by 300 pixels at 15 twips per pixel is 1500 by 4500 twips, so its width becomes
			' 1340 / 1500 * 4500 = 4020 twips.
			Dim logoWidth As Integer = (New C1.C1Preview.Unit(HeaderHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - 100) / VB6.PixelsToTwipsY(PicCoLogo.Height) * VB6.PixelsToTwipsX(PicCoLogo.Width)
			' Caps the logo column at 42% of the printable width; a printable width of 10000 twips
			' allows at most 4200.
			Dim maxLogoWidth As Integer = (PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip)) * 0.42
			Dim logoColumnWidth As Integer = Math.Min(logoWidth, maxLogoWidth)
			otbl.Cols(1).Size = New C1.C1Preview.Unit(logoColumnWidth, C1.C1Preview.UnitTypeEnum.Twip)
			' The logo cell spans the title and both name rows.
			otbl.Cells(0, 1).SpanRows = 3

			PageLayout1.PageHeader = otbl
		End If

		If Not IsExporting Then
			otbl = New C1.C1Preview.RenderTable
			mTextHead = New C1.C1Preview.RenderText
			mTextHead.Style.Font = New Font(moFormatObj.RPFtrFontName, moFormatObj.RPFtrFontSize, If(moFormatObj.RPFtrFontBold, FontStyle.Bold, FontStyle.Regular) + If(moFormatObj.RPFtrFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
			mTextHead.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPFtrColor)
			' The footer shows the time the document is built, not the time each page prints.
			mTextHead.Text = Date.Now.ToString("dddd d MMM yyyy  HH:mm")
			otbl.Cells(0, 0).RenderObject = mTextHead
			otbl.Cells(0, 0).RenderObject.Style.TextAlignVert = moFormatObj.RPFtrAlignment

			mTextHead = New C1.C1Preview.RenderText
			mTextHead.Style.Font = New Font(moFormatObj.RPFtrFontName, moFormatObj.RPFtrFontSize, If(moFormatObj.RPFtrFontBold, FontStyle.Bold, FontStyle.Regular) + If(moFormatObj.RPFtrFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
			mTextHead.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPFtrColor)
			' The page number text is added only when a starting page number is configured.
			' C1Preview replaces the [PageNo] tag on each page.
			If moFormatObj.RPFtrPageNumber IsNot Nothing Then
				mTextHead.Text = "Page [PageNo]"
			Else
				mTextHead.Text = ""
			End If
			otbl.Cells(0, 1).RenderObject = mTextHead
			otbl.Cells(0, 1).RenderObject.Style.TextAlignVert = moFormatObj.RPFtrAlignment

			opic = New C1.C1Preview.RenderImage
			opic.Image = PicRedSky
			otbl.Cells(0, 2).RenderObject = opic
			' The image column is fixed at 14 points; the other two columns share the remaining
			' width.
			otbl.Cols(2).Size = New C1.C1Preview.Unit(14, C1.C1Preview.UnitTypeEnum.Point)

			otbl.Style.GridLines.All = Nothing
			otbl.Style.Borders.All = Nothing
			otbl.Style.Padding.Top = New C1.C1Preview.Unit(100, C1.C1Preview.UnitTypeEnum.Twip)
			' Uses the same add, measure and remove step as the header. The footer margin padding
			' is added only after measuring, so FooterHeight leaves it out, and later arithmetic
			' subtracts RPMarginFooter separately.
			doc.Body.Children.Add(otbl)
			FooterHeight = otbl.CalcSize(New C1.C1Preview.Unit(PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip), C1.C1Preview.UnitTypeEnum.Twip), Unit.Auto).Height
			doc.Body.Children.Remove(otbl)
			PageLayout1.PageFooter = otbl
			PageLayout1.PageFooter.Style.Padding.Top = New C1.C1Preview.Unit(moFormatObj.RPMarginFooter, C1.C1Preview.UnitTypeEnum.Twip)


		End If

		' A page-sized area that becomes the watermark, drawn behind the page content.
		regArea = New C1.C1Preview.RenderArea
		regArea.Width = PageLayout1.PageSettings.Width
		regArea.Height = PageLayout1.PageSettings.Height
		regArea.X = C1.C1Preview.Unit.Empty
		regArea.Y = C1.C1Preview.Unit.Empty

		' The margin guides are three dashed rectangles, one each for the header band, the body
		' band and the footer band.
		If moFormatObj.RPShowMargins Then

			' The header guide starts at the top-left margin corner. Its height is the header
			' height less the 100 twips of padding under the header table.
			rct = New RenderRectangle(PageLayout1.PageSettings.LeftMargin, PageLayout1.PageSettings.TopMargin, New C1.C1Preview.Unit(PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip), C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(New C1.C1Preview.Unit(HeaderHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - 100, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef("1pt", Color.Black, System.Drawing.Drawing2D.DashStyle.Dash))
			regArea.Children.Add(rct)
			' The body guide's height is the page height less both margins, the header, the footer
			' and the footer margin. Example: 15840 − 720 − 720 − 1440 − 720 − 200 = 12040 twips.
			rct = New RenderRectangle(PageLayout1.PageSettings.LeftMargin, New C1.C1Preview.Unit(100, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip), C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(PageLayout1.PageSettings.Height.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.TopMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.BottomMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - New C1.C1Preview.Unit(HeaderHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - New C1.C1Preview.Unit(FooterHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - moFormatObj.RPMarginFooter, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef("1pt", Color.Black, System.Drawing.Drawing2D.DashStyle.Dash))
			regArea.Children.Add(rct)
			' The footer guide's height is the footer height less the 100-twip padding above the
			' footer table.
			rct = New RenderRectangle(PageLayout1.PageSettings.LeftMargin, New C1.C1Preview.Unit(100 + moFormatObj.RPMarginFooter, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip), C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(New C1.C1Preview.Unit(FooterHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - 100, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef("1pt", Color.Black, System.Drawing.Drawing2D.DashStyle.Dash))
			regArea.Children.Add(rct)

			' Only the three guides exist at this point, so indices 0 to 2 are always these
			' guides. Raising their ZOrder keeps them above the background fill that is added
			' next.
			regArea.Children(0).ZOrder = 100
			regArea.Children(1).ZOrder = 100
			regArea.Children(2).ZOrder = 100
		End If
		' A background fill is added only for a colour other than white, and it is added after the
		' guides so that their indices stay 0 to 2.
		If ColorTranslator.FromOle(moFormatObj.RPBackColor) <> Color.White Then
			Dim fillRect As RenderRectangle
			' The fill covers the whole page and has no outline.
			fillRect = New RenderRectangle(PageLayout1.PageSettings.Width, PageLayout1.PageSettings.Height, Nothing, ColorTranslator.FromOle(moFormatObj.RPBackColor))
			regArea.Children.Add(fillRect)
			fillRect.X = Unit.Empty
			fillRect.Y = Unit.Empty

		End If
		PageLayout1.Watermark = regArea


		' The border goes into a separate overlay area, drawn above the page content, so it is not
		' hidden behind the body table.
		If moFormatObj.RPPageBorder <> PageBorderStyle.None Then
			Dim topLeft As Point
			Dim topRight As Point, bottomLeft As Point, bottomRight As Point
			' Border corners sit 50 twips outside the printable width, with the top edge just
			' below the page header and the bottom edge just above the page footer.
			topLeft = New Point(PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - 50, _
						  New C1.C1Preview.Unit(HeaderHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) + PageLayout1.PageSettings.TopMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - 50)
			' Each corner sits 50 twips outside the printable width. Example: a left margin of 720
			' gives x = 670; a 1-inch header with a 720 top margin gives a top edge at 1440 + 720
			' − 50 = 2110.
			topRight = New Point(PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) + 50, _
						New C1.C1Preview.Unit(HeaderHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) + PageLayout1.PageSettings.TopMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - 50)
			bottomLeft = New Point(PageLayout1.PageSettings.LeftMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - 50, _
						PageLayout1.PageSettings.Height.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.BottomMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - New C1.C1Preview.Unit(FooterHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) + 50)
			bottomRight = New Point(PageLayout1.PageSettings.Width.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.RightMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) + 50, _
						PageLayout1.PageSettings.Height.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - PageLayout1.PageSettings.BottomMargin.ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) - New C1.C1Preview.Unit(FooterHeight, C1.C1Preview.UnitTypeEnum.Inch).ConvertUnit(C1.C1Preview.UnitTypeEnum.Twip) + 50)

			' A new area is built so the watermark area assigned above is left as it is.
			regArea = New C1.C1Preview.RenderArea
			regArea.Width = PageLayout1.PageSettings.Width
			regArea.Height = PageLayout1.PageSettings.Height
			regArea.X = C1.C1Preview.Unit.Empty
			regArea.Y = C1.C1Preview.Unit.Empty
			Dim sLineSize As String
			' The line width setting becomes a point string; for example, 2 becomes "2pt".
			sLineSize = moFormatObj.RPLineWidth.ToString & "pt"

			' Bottom draws the bottom edge, Top the top edge, BottomAndTop both, and Box all four
			' edges. None draws nothing but still installs an empty overlay.
			Select Case moFormatObj.RPPageBorder
				Case PageBorderStyle.Bottom
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(bottomLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))
				Case PageBorderStyle.Top
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(topLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))
				Case PageBorderStyle.BottomAndTop
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(bottomLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(topLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))
				Case PageBorderStyle.Box
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(bottomLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(topLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(topLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomLeft.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomLeft.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))
					regArea.Children.Add(New RenderLine(New C1.C1Preview.Unit(topRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(topRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.X, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.Unit(bottomRight.Y, C1.C1Preview.UnitTypeEnum.Twip), New C1.C1Preview.LineDef(sLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))))

				Case PageBorderStyle.None

			End Select
			PageLayout1.Overlay = regArea
		End If

		' The default layout applies to every page of the document.
		doc.PageLayouts.Default = PageLayout1
		' A fresh table holds the grid data; the header and footer tables already belong to the
		' layout.
		otbl = New C1.C1Preview.RenderTable
		If Not moFormatObj.RPFtrPageNumber Is Nothing Then
			' Page numbering restarts at the configured number where this table begins.
			otbl.PageNumberingChange = New PageNumberingChange(PageNumberingChangeModeEnum.ResetTo, CInt(moFormatObj.RPFtrPageNumber))
		End If
		' y is the last grid row index and x the last report column index. Example: a grid with 33
		' columns and a start column of 18 gives x = 14, so report columns 0 to 14 come from grid
		' columns 18 to 32.
		y = Grid.Rows - 1
		x = Grid.Cols - _startColumn - 1
		' C counts the rows actually printed, so kept rows are packed together, and the row number
		' shown is the printed position, not the grid row.
		If _checkHeaders Then
			Dim C As Integer = 0
			For j = 0 To y
				' Row 0 is always kept as the heading row; every other row is kept only when its
				' column 2 text contains "Summary".
				If CStr(Grid.Cell(CellPropertySettings.flexcpText, j, 2)).Contains("Summary") Or j = 0 Then
					For i = 0 To x
						lText = New C1.C1Preview.RenderText
						lText.Style.Font = New Font(moFormatObj.RPMainFontName, moFormatObj.RPMainFontSize, If(moFormatObj.RPMainFontBold, FontStyle.Bold, FontStyle.Regular) + If(moFormatObj.RPMainFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
						lText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPMainColor)
						' Only the first column of data rows gets a number: two digits and three
						' spaces, so printed row 5 reads "05   " followed by the cell text. The
						' heading row is never numbered.
						If moFormatObj.RPShowRowNumbers = True And i = 0 And j > 0 Then
							lText.Text = C.ToString("00") + "   " & Grid.TextMatrix(j, i + _startColumn)
						Else
							lText.Text = Grid.TextMatrix(j, i + _startColumn)
						End If
						otbl.Cells(C, i).RenderObject = lText
						' Data columns are right-aligned and the description column keeps the
						' default alignment.
						If i > 0 Then otbl.Cells(C, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
						If j = 0 Then otbl.Cells(C, i).RenderObject.Style.FontBold = True
						' Column 2 containing "Highlight" applies the highlight back colour, and
						' column 0 equal to "True" makes the row bold. Both markers can apply to
						' the same row.
						If CStr(Grid.Cell(CellPropertySettings.flexcpText, j, 2)).Contains("Highlight") Then otbl.Cells(C, i).Style.BackColor = ColorTranslator.FromOle(moFormatObj.RPHilightColor)
						If CStr(Grid.Cell(CellPropertySettings.flexcpText, j, 0)) = "True" Then otbl.Cells(C, i).RenderObject.Style.FontBold = True
					Next
					C += 1
				End If
			Next
			' y is the last printed row, so the rows added below follow it with no gap.
			y = C - 1
		Else
			' Without filtering, report row j is always grid row j, and the row number is the grid
			' row index.
			For j = 0 To y
				For i = 0 To x
					lText = New C1.C1Preview.RenderText
					lText.Style.Font = New Font(moFormatObj.RPMainFontName, moFormatObj.RPMainFontSize, If(moFormatObj.RPMainFontBold, FontStyle.Bold, FontStyle.Regular) + If(moFormatObj.RPMainFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
					lText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPMainColor)
					If moFormatObj.RPShowRowNumbers = True And i = 0 And j > 0 Then
						lText.Text = j.ToString("00") + "   " & Grid.TextMatrix(j, i + _startColumn)
					Else
						lText.Text = Grid.TextMatrix(j, i + _startColumn)
					End If
					otbl.Cells(j, i).RenderObject = lText
					If i > 0 Then otbl.Cells(j, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
					If j = 0 Then otbl.Cells(j, i).RenderObject.Style.FontBold = True
					If CStr(Grid.Cell(CellPropertySettings.flexcpText, j, 2)).Contains("Highlight") Then otbl.Cells(j, i).Style.BackColor = ColorTranslator.FromOle(moFormatObj.RPHilightColor)
					If CStr(Grid.Cell(CellPropertySettings.flexcpText, j, 0)) = "True" Then otbl.Cells(j, i).RenderObject.Style.FontBold = True
				Next
			Next
		End If

		' The bank balance date row is added only when the report header is exactly "Cash Flow".
		' It is written at the report row after the last printed row.
		If _reportHeader = "Cash Flow" Then
			' The new row goes straight after the last printed row: the last grid row when
			' unfiltered, or C − 1 when filtered.
			y = y + 1
			For i = 0 To x
				lText = New C1.C1Preview.RenderText
					' This row is always bold, whatever the main font setting says.
					lText.Style.Font = New Font(moFormatObj.RPMainFontName, moFormatObj.RPMainFontSize, FontStyle.Bold + If(moFormatObj.RPMainFontItalic, FontStyle.Italic, FontStyle.Regular), GraphicsUnit.Point)
					lText.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPMainColor)
				If i = 0 Then
					lText.Text = "BANK BALANCE DATE"
				Else
					If i = 1 Then
						lText.Text = "Total"
					Else
						' Report column 14 is labelled "Next Year"; columns 2 to 13 get dates.
						If i = 14 Then
							lText.Text = "Next Year"
						Else
							' Reads the month heading in report row 0, column 2, which has to be
							' an exact Months name or Enum.Parse throws. The month offset setting
							' and the column offset are then added. Example: "Jul" (6) plus offset
							' 1 at i = 2 gives 7, which is Aug; at i = 7 it gives 12.
							Dim iMonth As Integer = CInt(System.Enum.Parse(GetType(Months), CType(otbl.Cells(0, 2).RenderObject, RenderText).Text)) + moFormatObj.RPCashFlowMonth + i - 2
							' One subtraction of 12 maps sums from 12 to 23 back into 0 to 11, so
							' 12 becomes Jan.
							If iMonth > 11 Then
								iMonth -= 12
							End If
							' A day setting of 28 stands for month end and uses the fixed day
							' table; any other value prints the next day. A setting of 14 gives
							' "15-Aug", and 28 gives "31-Aug".
							If moFormatObj.RPCashFlowDay = 28 Then
								lText.Text = GetLastDayOfMonth(iMonth) & "-" & System.Enum.GetName(GetType(Months), iMonth)
							Else
								lText.Text = (moFormatObj.RPCashFlowDay + 1).ToString & "-" & System.Enum.GetName(GetType(Months), iMonth)
							End If
						End If
					End If
				End If
				' The label column is left-aligned and the date columns are right-aligned.
				otbl.Cells(y, i).RenderObject = lText
				If i = 0 Then
					otbl.Cells(y, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Left
				Else
					otbl.Cells(y, i).Style.TextAlignHorz = C1.C1Preview.AlignHorzEnum.Right
				End If
			Next
		End If

		' A table wider than the page is split across extra pages.
		otbl.SplitHorzBehavior = C1.C1Preview.SplitBehaviorEnum.SplitIfNeeded
		' The row height setting is applied as both top and bottom padding; side padding is fixed
		' at 50 twips.
		otbl.CellStyle.Padding.Top = New C1.C1Preview.Unit(moFormatObj.RPRowHeight, C1.C1Preview.UnitTypeEnum.Twip)
		otbl.CellStyle.Padding.Bottom = New C1.C1Preview.Unit(moFormatObj.RPRowHeight, C1.C1Preview.UnitTypeEnum.Twip)
		otbl.CellStyle.Padding.Left = New C1.C1Preview.Unit(50, C1.C1Preview.UnitTypeEnum.Twip)
		otbl.CellStyle.Padding.Right = New C1.C1Preview.Unit(50, C1.C1Preview.UnitTypeEnum.Twip)

		' Absolute sizing makes the column widths exact. Example: a description width of 3000 and
		' a data width of 1000 with 15 columns gives 3000 + 14 * 1000 = 17000 twips.
		otbl.ColumnSizingMode = C1.C1Preview.TableSizingModeEnum.Absolute
		otbl.Cols(0).Size = New C1.C1Preview.Unit(moFormatObj.RPDescWidth, C1.C1Preview.UnitTypeEnum.Twip)
		For i = 1 To otbl.Cols.Count - 1
			otbl.Cols(i).Size = New C1.C1Preview.Unit(moFormatObj.RPDataWidth, C1.C1Preview.UnitTypeEnum.Twip)
		Next
		otbl.Width = New C1.C1Preview.Unit(moFormatObj.RPDescWidth + (otbl.Cols.Count - 1) * moFormatObj.RPDataWidth, C1.C1Preview.UnitTypeEnum.Twip)
		' Row 0 repeats at the top of each page. Column 0, set below, repeats on each page that a
		' horizontal split creates.
		otbl.RowGroups(0, 1).PageHeader = True
		' An empty 1-twip row after the last row is marked as a page footer. Lines set on its row
		' group therefore close the table at the foot of every page.
		otbl.Cells(y + 1, 0).RenderObject = New C1.C1Preview.RenderText("")
		otbl.RowGroups(y + 1, 1).PageFooter = True
		otbl.Cells(y + 1, 0).RenderObject.Height = New C1.C1Preview.Unit(1, C1.C1Preview.UnitTypeEnum.Twip)
		otbl.ColGroups(0, 1).PageHeader = True
		Dim sTableLineSize As String
		sTableLineSize = moFormatObj.RPTableLineWidth.ToString & "pt"
		' All grid lines are cleared first, so each style below draws only the lines it names.
		otbl.Style.GridLines.All = Nothing
		Select Case moFormatObj.RPTableBorder

			' Draws the table's bottom edge, a line under the heading row and a line under the
			' footer row.
			Case TableBorderStyle.Bottom
				otbl.Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(0, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(y + 1, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			' Draws lines above and below the heading row only.
			Case TableBorderStyle.Top
				otbl.RowGroups(0, 1).Style.GridLines.Top = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(0, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			Case TableBorderStyle.TopBottom
				otbl.RowGroups(0, 1).Style.GridLines.Top = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(0, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(y + 1, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			Case TableBorderStyle.Box
				otbl.RowGroups(0, 1).Style.GridLines.Top = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(0, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(y + 1, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Left = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Right = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			' Draws the left edge and the vertical lines between columns, with no horizontal
			' lines.
			Case TableBorderStyle.Columns
				otbl.Style.GridLines.Left = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Vert = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))

			' Draws the Top and Bottom lines together with the Columns lines.
			Case TableBorderStyle.ColTopBottom
				otbl.RowGroups(0, 1).Style.GridLines.Top = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(0, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(y + 1, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Left = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Vert = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))

			' Draws every outer and inner grid line.
			Case TableBorderStyle.All
				otbl.Style.GridLines.All = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			' Draws the outer box plus a horizontal line between each pair of rows.
			Case TableBorderStyle.BoxRows
				otbl.Style.GridLines.Top = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Left = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Right = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Horz = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			' Draws the heading and footer lines, the left and right edges, and the vertical lines
			' between columns.
			Case TableBorderStyle.BoxColumns
				otbl.RowGroups(0, 1).Style.GridLines.Top = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(0, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.RowGroups(y + 1, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Left = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Right = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
				otbl.Style.GridLines.Vert = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			' Draws only the line under the heading row.
			Case TableBorderStyle.BelowHeader
				otbl.RowGroups(0, 1).Style.GridLines.Bottom = New C1.C1Preview.LineDef(sTableLineSize, ColorTranslator.FromOle(moFormatObj.RPLineColour))
			Case TableBorderStyle.None

		End Select
		' Added last, so when exporting it follows the header table that was left in the body.
		doc.Body.Children.Add(otbl)
		Return ""
	End Function

	''' <summary>
	''' Returns the day count as text from a fixed table in which February is always 28. A value
	''' outside 0 to 11 matches no case and returns an empty string.
	''' </summary>
	Private Function GetLastDayOfMonth(ByVal month As Months) As String
		Dim sDate As String = ""
		Select Case month
			Case Months.Jan
				sDate = "31"
			Case Months.Feb
				sDate = "28"
			Case Months.Mar
				sDate = "31"
			Case Months.Apr
				sDate = "30"
			Case Months.May
				sDate = "31"
			Case Months.Jun
				sDate = "30"
			Case Months.Jul
				sDate = "31"
			Case Months.Aug
				sDate = "31"
			Case Months.Sep
				sDate = "30"
			Case Months.Oct
				sDate = "31"
			Case Months.Nov
				sDate = "30"
			Case Months.Dec
				sDate = "31"
		End Select
		Return sDate

	End Function

	Public Property ReportHeader() As String
		Get
			Return _reportHeader
		End Get
		Set(ByVal Value As String)
			_reportHeader = Value
		End Set
	End Property
	''' <summary>
	''' The setter keeps the first copied grid column one past the hidden count; for example, 5
	''' hidden columns start the copy at grid column 6.
	''' </summary>
	Public Overrides Property HiddenColumns() As Integer
		Get
			Return MyBase.HiddenColumns
		End Get
		Set(ByVal Value As Integer)
			MyBase.HiddenColumns = Value
			_startColumn = MyBase.HiddenColumns + 1
		End Set
	End Property

	Public Property Monthly() As Boolean
		Get
			Return _monthly
		End Get
		Set(Value As Boolean)
			_monthly = Value
		End Set
	End Property
	''' <summary>
	''' Selects the filtered mode in MakeDoc; it has to be set before MakeDoc runs to have an
	''' effect.
	''' </summary>
	Public Property CheckHeaders() As Boolean
		Get
			Return _checkHeaders
		End Get
		Set(Value As Boolean)
			_checkHeaders = Value
		End Set
	End Property
End Class
