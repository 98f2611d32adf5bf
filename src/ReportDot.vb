' Builds a one-page landscape print document that centres a bitmap, scaled to fill the usable page
' area, above a footer with the current date and time and, optionally, a page number. The caller
' sets DotReportPicture before calling MakeDoc. MakeDoc clears the document, builds the layout and
' footer from the inherited format settings, and measures the footer. It then sizes the picture's
' row and side columns from the space that remains.
Imports C1.C1Preview
Imports System.Drawing

Public Class ReportDot
    Inherits Report

    Private _dotReportPicture As Bitmap

    Public Sub New(ByRef glob As BrisaLinCommon.ClsGlobal)
        MyBase.New(glob)
    End Sub
    Public Overrides Function MakeDoc(ByVal doc As C1.C1Preview.C1PrintDocument) As String
        If HiddenColumns = -1 Then
            HiddenColumns = 17
        End If

        ' Clearing first means repeated calls rebuild the document instead of stacking content.
        doc.Clear()
        doc.Style.Font = New Font("Arial", 8)


        Dim pl As New PageLayout
        pl.PageSettings = New C1.C1Preview.C1PageSettings
        pl.PageSettings.Landscape = True
        pl.PageSettings.PaperKind = CType(moFormatObj.RPPageSize, System.Drawing.Printing.PaperKind)
        ' At 1440 twips per inch, 576 twips is 0.4 in and 450 twips is 0.3125 in.
        pl.PageSettings.TopMargin = New Unit(450, UnitTypeEnum.Twip)
        pl.PageSettings.BottomMargin = New Unit(576, UnitTypeEnum.Twip)
        pl.PageSettings.LeftMargin = New Unit(576, UnitTypeEnum.Twip)
        pl.PageSettings.RightMargin = New Unit(576, UnitTypeEnum.Twip)

        Dim rtFooterTop As New RenderTable
        Dim rtCell As RenderText

        ' This empty first cell is a spacer; its width is set later so the footer text lines up
        ' with the picture's left edge.
        rtFooterTop.Cells(0, 0).RenderObject = New RenderText("")

        rtCell = New RenderText()
        ' Bold and italic are combined by adding their enum values; with both flags false the
        ' style is 0, which is Regular.
        rtCell.Style.Font = New Font(moFormatObj.RPFtrFontName, moFormatObj.RPFtrFontSize, _
            CType(If(moFormatObj.RPFtrFontBold, CInt(FontStyle.Bold), 0) + _
            If(moFormatObj.RPFtrFontItalic, CInt(FontStyle.Italic), 0), FontStyle), _
            GraphicsUnit.Point)
        rtCell.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPFtrColor)
        rtCell.Text = Date.Now.ToString("dddd d MMM yyyy  HH:mm")
        rtFooterTop.Cells(0, 1).RenderObject = rtCell
        rtFooterTop.Cells(0, 1).RenderObject.Style.TextAlignVert = CType(moFormatObj.RPFtrAlignment, AlignVertEnum)

        rtCell = New RenderText()
        rtCell.Style.Font = New Font(moFormatObj.RPFtrFontName, moFormatObj.RPFtrFontSize, _
            CType(If(moFormatObj.RPFtrFontBold, CInt(FontStyle.Bold), 0) + _
            If(moFormatObj.RPFtrFontItalic, CInt(FontStyle.Italic), 0), FontStyle), _
            GraphicsUnit.Point)
        rtCell.Style.TextColor = ColorTranslator.FromOle(moFormatObj.RPFtrColor)
        If Not moFormatObj.RPFtrPageNumber Is Nothing Then
            ' [PageNo] is a tag that the preview engine replaces with the page number at render
            ' time.
            rtCell.Text = "Page [PageNo]"
        Else
            rtCell.Text = ""
        End If
        rtFooterTop.Cells(0, 2).RenderObject = rtCell
        rtFooterTop.Cells(0, 2).RenderObject.Style.TextAlignVert = CType(moFormatObj.RPFtrAlignment, AlignVertEnum)


        rtFooterTop.Style.GridLines.All = Nothing
        rtFooterTop.Style.Borders.All = Nothing

        ' The footer is added to the body only so CalcSize can measure it against the usable
        ' width. It is removed before becoming the page footer so it is not rendered twice.
        doc.Body.Children.Add(rtFooterTop)
        FooterHeight = rtFooterTop.CalcSize(New Unit(pl.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twip) - _
                pl.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twip) - pl.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twip), UnitTypeEnum.Twip), Unit.Auto).Height
        doc.Body.Children.Remove(rtFooterTop)

        pl.PageFooter = rtFooterTop

        doc.PageLayouts.Default = pl

        Dim rt As RenderTable = New RenderTable()
        rt.Cells(0, 0).RenderObject = New RenderText("")
        rt.Cells(0, 1).RenderObject = New RenderImage(_dotReportPicture)
        rt.Cells(0, 2).RenderObject = New RenderText("")

        ' Usable height is the page height minus the top and bottom margins and the footer.
        ' FooterHeight is in inches, as CalcSize measures it, and is converted to twips here.
        Dim pageHeightTwips As Integer = CInt(pl.PageSettings.Height.ConvertUnit(UnitTypeEnum.Twip) _
                                - pl.PageSettings.TopMargin.ConvertUnit(UnitTypeEnum.Twip) - pl.PageSettings.BottomMargin.ConvertUnit(UnitTypeEnum.Twip) - New Unit(FooterHeight, UnitTypeEnum.Inch).ConvertUnit(UnitTypeEnum.Twip))
        ' Keeps the aspect ratio when the height fills the page: a usable height of 10000 twips
        ' and a 600×400 px bitmap give a width of 10000/400*600 = 15000 twips.
        Dim pictureWidthTwips As Integer = CInt(pageHeightTwips / _dotReportPicture.Height * _dotReportPicture.Width)
        ' A picture too wide for that is fitted to the usable width instead, its height scaled with it.
        Dim usableWidthTwips As Integer = CInt(pl.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twip) - pl.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twip) - pl.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twip))
        If pictureWidthTwips > usableWidthTwips Then
            ' Continuing the example with a usable width of 14000 twips: the height becomes
            ' 14000/600*400 ≈ 9333 twips and the width becomes 14000.
            pageHeightTwips = CInt(usableWidthTwips / _dotReportPicture.Width * _dotReportPicture.Height)
            pictureWidthTwips = usableWidthTwips
        End If

        ' Half the leftover width goes to each side column to centre the picture; 14000 − 12000
        ' leaves 1000 twips per side.
        Dim marginTwips As Integer = CInt((pl.PageSettings.Width.ConvertUnit(UnitTypeEnum.Twip) _
                                - pl.PageSettings.LeftMargin.ConvertUnit(UnitTypeEnum.Twip) - pl.PageSettings.RightMargin.ConvertUnit(UnitTypeEnum.Twip) _
                                - pictureWidthTwips) / 2)
        rt.Rows(0).Size = New Unit(pageHeightTwips, UnitTypeEnum.Twip)

        rt.Cols(0).Size = New Unit(marginTwips, UnitTypeEnum.Twip)
        rt.Cols(2).Size = New Unit(marginTwips, UnitTypeEnum.Twip)

        ' The cast holds because the default layout's footer is the RenderTable assigned above.
        ' Widening its spacer to the margin plus 230 twips shifts the date in line with the
        ' picture.
        CType(doc.PageLayouts.Default.PageFooter, RenderTable).Cols(0).Size = New Unit(marginTwips + 230, UnitTypeEnum.Twip)

        doc.Body.Children.Add(rt)

        ' An empty string is returned on every path.
        Return ""
    End Function

    ''' <summary>
    ''' This must be assigned before MakeDoc, which reads the bitmap's size and image.
    ''' </summary>
    Public Property DotReportPicture() As Bitmap
        Get
            Return _dotReportPicture
        End Get
        Set(ByVal Value As Bitmap)
            _dotReportPicture = Value
        End Set
    End Property
End Class
