Imports C1.Win.C1Chart
Imports CalroMex
Imports Xunit

''' <summary>
''' Each test draws a column chart through Draw and checks either the image it returns or the
''' C1Chart behind it, which C1ChartOf reaches by reflection.
''' </summary>
Public Class ChartTests

    ''' <summary>
    ''' Series row r takes Colours(r - 1), so Draw accepts at most two series rows after the
    ''' category row.
    ''' </summary>
    Private Shared ReadOnly Colours() As Color = {Color.FromArgb(200, 0, 50), Color.FromArgb(20, 120, 220)}

    ''' <summary>
    ''' Draws a chart of the series given (row 0 the categories) and returns its chart control.
    ''' </summary>
    Private Shared Function Draw(ByVal rows As String()(), Optional ByVal stacked As Boolean = False, Optional ByVal percent As Boolean = False,
                                 Optional ByVal currency As Boolean = False, Optional ByVal title As String = "Title",
                                 Optional ByRef image As Image = Nothing) As C1Chart
        ' The jagged rows are copied into a rectangular array sized by row 0, so every row must be
        ' at least as long as row 0.
        Dim data(rows.Length - 1, rows(0).Length - 1) As String
        Dim options As New ArrayList
        For r As Integer = 0 To rows.Length - 1
            For c As Integer = 0 To rows(0).Length - 1
                data(r, c) = rows(r)(c)
            Next
            ' Row 0 holds the categories and gets no series option; each later row r is labelled
            ' "Series r".
            If r > 0 Then options.Add(New SeriesOption With {.Label = "Series " & r, .Color = Colours(r - 1)})
        Next
        Dim chart As New Chart(Chart.ChartTypeEnum.BarChart_Column) With {
            .ChartData = data, .SeriesOptions = options, .Stacked = stacked, .IsPercentage = percent,
            .IsCurrency = currency, .Title = title, .DrawLegend = True}
        ' Because image is ByRef, the caller also gets the 400 by 350 rendering.
        image = chart.GetImage(New Size(400, 350))
        Return C1ChartOf(chart)
    End Function

    <Fact>
    Public Sub GetImageDrawsTheBarsOfTheData()
        Dim image As Image = Nothing
        Dim c1 As C1Chart = Draw({New String() {"A", "B"}, New String() {"35", "5"}}, image:=image)
        Assert.Equal(New Size(400, 350), image.Size)
        Dim plot As New Rectangle(c1.ChartArea.PlotArea.Location, c1.ChartArea.PlotArea.Size)
        Dim bitmap As Bitmap = CType(image, Bitmap)
        ' The bar of A reaches 35 of 40; B's only 5, so above it is background.
        Dim x As Integer = plot.X + plot.Width \ 4, y As Integer = plot.Bottom - plot.Height * 30 \ 40
        Assert.Equal(Colours(0).ToArgb(), bitmap.GetPixel(x, y).ToArgb())
        Assert.NotEqual(Colours(0).ToArgb(), bitmap.GetPixel(plot.X + plot.Width * 3 \ 4, y).ToArgb())
    End Sub

    <Fact>
    Public Sub ScaleRoundsUpToTheNextStep()
        Dim y As Axis = Draw({New String() {"A", "B"}, New String() {"35", "12"}}).ChartArea.AxisY
        ' A top value of 35 rounds up to 40 in steps of 5, and the minimum stays 0 when nothing is
        ' negative.
        Assert.Equal({0.0, 40, 5}, {y.Min, y.Max, y.UnitMajor})

        y = Draw({New String() {"A", "B"}, New String() {"12", "-35"}}).ChartArea.AxisY
        ' With 12 and -35, each end rounds outward on its own (-40 and 20). Zero then gets a
        ' grid-lined label, with Mixed annotation.
        Assert.Equal(-40, y.Min, 6)
        Assert.Equal({20.0, 5}, {y.Max, y.UnitMajor})
        Assert.Equal(AnnotationMethodEnum.Mixed, y.AnnoMethod)
        Assert.Contains(y.ValueLabels, Function(l) l.NumericValue = 0 AndAlso l.GridLine)

        ' A blank cell counts as 0 in the scale, as it does in the bars.
        Dim blank = {New String() {"A", "B"}, New String() {"35", ""}}
        ' The blank cell adds nothing, so both the side-by-side and stacked charts top out at 40.
        Assert.Equal({40.0, 40}, {Draw(blank).ChartArea.AxisY.Max, Draw(blank, stacked:=True).ChartArea.AxisY.Max})
    End Sub

    <Fact>
    Public Sub PercentagesAndCurrencyFormatTheScale()
        Dim rows = {New String() {"A"}, New String() {"35"}}
        Dim y As Axis = Draw(rows, percent:=True).ChartArea.AxisY
        Assert.Equal("0%", y.AnnoFormatString)
        ' As a percentage the scale is in fractions, 0.35 rounding to 0.4 in steps of 0.05.
        Assert.Equal(0.4, y.Max, 6)
        Assert.Equal(0.05, y.UnitMajor, 6)
        Assert.Equal("$0", Draw(rows, currency:=True).ChartArea.AxisY.AnnoFormatString)
        ' When both flags are set, the currency format is the one used.
        Assert.Equal("$0", Draw(rows, percent:=True, currency:=True).ChartArea.AxisY.AnnoFormatString)
        Assert.Equal(FormatEnum.No, Draw(rows).ChartArea.AxisY.AnnoFormat)
    End Sub

    <Fact>
    Public Sub StackedChartsScaleToTheTotals()
        Dim rows = {New String() {"A", "B"}, New String() {"20", "4"}, New String() {"15", "4"}}
        ' The stacked totals are 20 + 15 = 35 and 8, so the scale rounds to 40; unstacked, the
        ' highest single value is 20.
        Assert.Equal(40.0, Draw(rows, stacked:=True).ChartArea.AxisY.Max)
        Assert.Equal(20.0, Draw(rows).ChartArea.AxisY.Max)
    End Sub

    <Fact>
    Public Sub LongTitlesWrapAndWideLabelsBecomeNumbers()
        Dim categories() As String = Enumerable.Range(0, 20).Select(Function(i) "Supercalifragilistic").ToArray()
        Dim c1 As C1Chart = Draw({categories, Enumerable.Repeat("3", 20).ToArray(), Enumerable.Repeat("4", 20).ToArray()},
                                 title:="Lamb Value per Kg & Cost of Production per Kg")
        Assert.Contains(Environment.NewLine, c1.Header.Text)
        ' The header must fit within the width left after the legend and a margin of 2.3% of 400,
        ' that is 9.2.
        Assert.True(c1.Header.Size.Width <= 400 - c1.Legend.Size.Width - 400 * 0.023)
        Assert.Equal(Enumerable.Range(1, 20).Select(Function(i) i.ToString()), c1.ChartArea.AxisX.ValueLabels.Select(Function(l) l.Text))

        ' A word wider than the room left of the legend ends the wrapping on a line of its own.
        Dim word As String = "Supercalifragilisticexpialidocious"
        ' Drawing runs on a task with a 30-second limit, so a wrap that never finishes fails the
        ' test instead of hanging it.
        Dim drawing As Task(Of C1Chart) = Task.Run(Function() Draw({New String() {"A"}, New String() {"3"}, New String() {"4"}}, title:="Lamb " & word))
        Assert.True(drawing.Wait(TimeSpan.FromSeconds(30)))
        Assert.Equal("Lamb" & Environment.NewLine & word, drawing.Result.Header.Text)
    End Sub

    <Fact>
    Public Sub OneCategoryStandsInTheMiddle()
        Dim x As Axis = Draw({New String() {"A"}, New String() {"3"}}).ChartArea.AxisX
        ' A lone category sits at 0 with one unit either side; two categories get half a unit of
        ' margin.
        Assert.Equal({-1.0, 1}, {x.Min, x.Max})
        x = Draw({New String() {"A", "B"}, New String() {"3", "4"}}).ChartArea.AxisX
        Assert.Equal({-0.5, 1.5}, {x.Min, x.Max})
    End Sub

End Class
