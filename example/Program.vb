Imports System.Drawing.Imaging
Imports System.IO
Imports BrisaLinCommon
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid.Classic
Imports CalroMex

''' <summary>
''' Does the host program's part: fills a grid from a CSV file, makes a report, builds its document
''' and prints what the document holds, saving its images as PNG files in the current folder.
''' </summary>
Module Program

    Private _imageCount As Integer

    ''' <summary>
    ''' Options are taken out of the word list before the positional words are read, so words(0) to
    ''' words(2) are the same wherever the options stood; "charts data.csv 3 --farm North" leaves
    ''' ["charts", "data.csv", "3"]. Bad usage returns 2 and success returns 0.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        Dim words As New List(Of String)(args)
        Dim owner As String = TakeOption(words, "--owner")
        Dim farm As String = TakeOption(words, "--farm")
        ' List.Remove both tests for the flag and takes its first occurrence out, so the flag
        ' cannot be read as a positional word.
        Dim summary As Boolean = words.Remove("--summary")
        Dim noPhysical As Boolean = words.Remove("--no-physical")
        Dim margins As Boolean = words.Remove("--margins")
        ' "dot" needs only the picture path; the other modes also need a third word, the report
        ' header or the sector id.
        If words.Count < 2 OrElse (words(0) <> "dot" AndAlso words.Count < 3) Then
            Console.Error.WriteLine("usage: grid <data.csv> ""<report header>"" [--summary]" & Environment.NewLine &
                                    "       charts <data.csv> <sector id> [--no-physical] [--margins]" & Environment.NewLine &
                                    "       dot <picture file>" & Environment.NewLine &
                                    "       each with [--owner NAME] [--farm NAME]")
            Return 2
        End If

        Dim glob As New ClsGlobal()
        Dim report As Report
        Select Case words(0)
            Case "grid"
                report = New ReportGrid(glob) With {.ReportHeader = words(2), .CheckHeaders = summary}
            Case "charts"
                ' The sector id must parse as an integer, or CInt throws.
                report = New ReportCharts(glob) With {.SubCategoryID = CInt(words(2)), .ShowPhysicalCharts = Not noPhysical, .AllowMargins = margins}
            Case Else
                report = New ReportDot(glob) With {.DotReportPicture = New Bitmap(words(1))}
        End Select
        ' The dot report gets no grid, since its second word is a picture and not a CSV file.
        If words(0) <> "dot" Then report.Grid = ReadCsv(words(1))
        report.HiddenColumns = 17
        report.OwnerName = owner
        report.FarmName = farm
        Console.WriteLine("SuccessfullyLoaded: " & report.SuccessfullyLoaded)
        ' Without the logos the report is built as for an export, which needs none.
        If Not report.SuccessfullyLoaded Then report.IsExporting = True

        Dim doc As New C1PrintDocument()
        Dim message As String = report.MakeDoc(doc)
        ' MakeDoc is called again until it returns an empty string, and each message it returns on
        ' the way is printed.
        Do While message <> ""
            Console.WriteLine(message)
            message = report.MakeDoc(doc)
        Loop
        report.CleanUp()

        ' Both layouts may be Nothing when the report sets none, so each one is checked before
        ' use. Margins are shown in twips: a 1-inch margin prints as 1440.
        For Each layout As KeyValuePair(Of String, PageLayout) In {New KeyValuePair(Of String, PageLayout)("first page", doc.PageLayouts.FirstPage),
                                                                    New KeyValuePair(Of String, PageLayout)("default", doc.PageLayouts.Default)}
            If layout.Value IsNot Nothing Then
                Dim ps As C1PageSettings = layout.Value.PageSettings
                Console.WriteLine("Page layout ({0}): {1} {2}, margins top {3} bottom {4} left {5} right {6} twips", layout.Key, ps.PaperKind,
                                  If(ps.Landscape, "landscape", "portrait"), ps.TopMargin.ConvertUnit(UnitTypeEnum.Twip),
                                  ps.BottomMargin.ConvertUnit(UnitTypeEnum.Twip), ps.LeftMargin.ConvertUnit(UnitTypeEnum.Twip), ps.RightMargin.ConvertUnit(UnitTypeEnum.Twip))
                PrintObject("page header", layout.Value.PageHeader)
                PrintObject("page footer", layout.Value.PageFooter)
                ' Only the direct children of a RenderArea are counted; any other object counts as
                ' 0.
                Console.WriteLine("  watermark shapes: {0}, overlay shapes: {1}", Shapes(layout.Value.Watermark), Shapes(layout.Value.Overlay))
            End If
        Next
        ' Only the body's top-level objects are printed; a table's cells are expanded by
        ' PrintObject, but an area's children are not.
        For Each child As RenderObject In doc.Body.Children
            PrintObject("body", child)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' When the name is missing, or is the last word with nothing after it, the list is left as it
    ''' is and "" is returned; otherwise the name and its value are both removed.
    ''' </summary>
    Private Function TakeOption(ByVal words As List(Of String), ByVal name As String) As String
        Dim i As Integer = words.IndexOf(name)
        If i < 0 OrElse i + 1 >= words.Count Then Return ""
        Dim value As String = words(i + 1)
        words.RemoveRange(i, 2)
        Return value
    End Function

    ''' <summary>
    ''' Reads a CSV file into a grid, row 0 the headings. A quoted field may hold commas.
    ''' </summary>
    Private Function ReadCsv(ByVal path As String) As C1FlexGridClassic
        ' A double quote only toggles the quoted state and is never kept, so a,"b,c",d gives a |
        ' b,c | d, and a doubled quote inside quotes disappears: "say ""hi""" gives say hi.
        Dim rows As New List(Of List(Of String))
        For Each line As String In File.ReadAllLines(path)
            Dim fields As New List(Of String)
            Dim field As New System.Text.StringBuilder()
            Dim quoted As Boolean = False
            For Each c As Char In line
                If c = """"c Then
                    quoted = Not quoted
                ElseIf c = ","c AndAlso Not quoted Then
                    fields.Add(field.ToString())
                    field.Clear()
                Else
                    field.Append(c)
                End If
            Next
            fields.Add(field.ToString())
            rows.Add(fields)
        Next
        ' The grid is as wide as the longest line, so cells past the end of a shorter line are
        ' never set. An empty file makes rows.Max throw, because it has no element to return.
        Dim grid As New C1FlexGridClassic With {.Rows = rows.Count, .Cols = rows.Max(Function(r) r.Count)}
        For r As Integer = 0 To rows.Count - 1
            For c As Integer = 0 To rows(r).Count - 1
                grid.TextMatrix(r, c) = rows(r)(c)
            Next
        Next
        Return grid
    End Function

    Private Function Shapes(ByVal area As RenderObject) As Integer
        Return If(TypeOf area Is RenderArea, CType(area, RenderArea).Children.Count, 0)
    End Function

    ''' <summary>
    ''' Prints a table row by row, a cell's text marked * when bold and # when highlighted; saves
    ''' each image as a PNG file and prints its name.
    ''' </summary>
    Private Sub PrintObject(ByVal place As String, ByVal obj As RenderObject)
        If TypeOf obj Is RenderTable Then
            Dim table As RenderTable = CType(obj, RenderTable)
            ' A column whose size converts to 0 twips is shown as "auto"; other widths are rounded
            ' to whole twips.
            Console.WriteLine("  {0} table, {1} rows x {2} columns, widths in twips: {3}", place, table.Rows.Count, table.Cols.Count,
                              String.Join(", ", From i In Enumerable.Range(0, table.Cols.Count) Select If(table.Cols(i).Size.ConvertUnit(UnitTypeEnum.Twip) = 0, "auto", CStr(Math.Round(table.Cols(i).Size.ConvertUnit(UnitTypeEnum.Twip))))))
            For r As Integer = 0 To table.Rows.Count - 1
                Dim cells As New List(Of String)
                For c As Integer = 0 To table.Cols.Count - 1
                    Dim cell As TableCell = table.Cells(r, c)
                    ' "#" marks a cell whose style sets a BackColor.
                    cells.Add(Describe(cell.RenderObject) & If(cell.Style.BackColor.IsEmpty, "", "#"))
                Next
                ' Rows whose cells all describe as empty are not printed.
                If cells.Any(Function(text) text <> "") Then Console.WriteLine("    " & String.Join(" | ", cells))
            Next
        ElseIf obj IsNot Nothing Then
            Console.WriteLine("  {0}: {1}", place, Describe(obj))
        End If
    End Sub

    ''' <summary>
    ''' Text has its line breaks shown as " / ", with "*" added when bold. Each image with a picture
    ''' is saved under the next number, image1.png, image2.png and so on, and its name is returned.
    ''' Every other object gives "".
    ''' </summary>
    Private Function Describe(ByVal obj As RenderObject) As String
        If TypeOf obj Is RenderText Then
            Return CType(obj, RenderText).Text.Replace(Environment.NewLine, " / ") & If(obj.Style.FontBold, "*", "")
        ElseIf TypeOf obj Is RenderImage AndAlso CType(obj, RenderImage).Image IsNot Nothing Then
            ' The counter is shared across the whole run, so images from headers, footers and the
            ' body never get the same name.
            _imageCount += 1
            Dim name As String = "image" & _imageCount & ".png"
            CType(obj, RenderImage).Image.Save(name, ImageFormat.Png)
            Return "[" & name & "]"
        End If
        Return ""
    End Function

End Module
