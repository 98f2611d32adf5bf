''' <summary>
''' Builds a column chart from a grid of strings with a C1Chart control, and returns it as an image
''' or Nothing. A caller constructs it and sets the write-only properties (ChartData, SeriesOptions,
''' Title and the flags), then calls GetImage, which sizes the control and runs DrawColumn.
''' DrawColumn loads the series and derives a rounded Y scale through CheckHighScaleValue, GetScales
''' and getScaleValues, which share the _Vertical fields. It then places the legend, title and plot
''' area and shortens the X labels until each fits its column. Layout sizes are only current after a
''' render, so RefreshChart renders and discards an image between steps, and the Paint handler draws
''' the X labels centred in equal-width cells.
''' </summary>
Public Class Chart
    ''' <summary>
    ''' Created in the constructor and drawn off-screen. Every size this class reads (header,
    ''' legend, plot area, label rectangles) is current only after a render, which RefreshChart
    ''' triggers.
    ''' </summary>
    Dim WithEvents C1Chart1 As C1.Win.C1Chart.C1Chart

    'Vertical Scale'
    Dim _VerticalMajorTickInterval As Double
    Dim _VerticalMinorTickInterval As Double
    ''' <summary>
    ''' Y-axis bounds and tick steps shared by DrawColumn, CheckHighScaleValue and GetScales.
    ''' DrawColumn resets all four to 0 before each scale pass and divides them by 100 for
    ''' percentage charts.
    ''' </summary>
    Dim _VerticalMaxValue As Double
    Dim _VerticalMinValue As Double

    '-----------------------------------
    Dim _Title As String = ""
    Dim _IsPercentage As Boolean
    Dim _IsCurrency As Boolean
    Dim _DrawLegend As Boolean
    Dim _Stacked As Boolean
    Dim _BackColor As Color = Color.White
    ''' <summary>
    ''' Row 0 holds the category labels, and rows 1 to GetUpperBound(0) hold one series each; column
    ''' i is category i. For example, a 3 x 4 grid gives 2 series over 4 categories. Cells are read
    ''' with Val, so text that is not a number plots as 0.
    ''' </summary>
    Dim _ChartData(,) As String
    ''' <summary>
    ''' Set only by the constructor, and always to BarChart_Column whatever type was passed;
    ''' GetImage branches on it.
    ''' </summary>
    Dim _ChartType As ChartTypeEnum
    ''' <summary>
    ''' Holds SeriesOption items, which DrawColumn reads at index S - 1 for data row S, so it needs
    ''' at least as many items as there are series rows.
    ''' </summary>
    Dim _SeriesOptions As ArrayList
    ''' <summary>
    ''' Chooses the fixed size RefreshChart lays the chart out at; it does not change the size
    ''' GetImage returns.
    ''' </summary>
    Dim _ChartSize As ChartSizeEnum = ChartSizeEnum.Square

    ''' <summary>
    ''' The type argument only decides whether the styling block runs, because _ChartType is set
    ''' before the Select. Any other value shows an error box and leaves the control unstyled.
    ''' </summary>
    Public Sub New(ByVal type As ChartTypeEnum)
        MyBase.New()

        C1Chart1 = New C1.Win.C1Chart.C1Chart
        Me.C1Chart1.Name = "C1Chart1"
        _ChartType = ChartTypeEnum.BarChart_Column

        Select Case type
            Case ChartTypeEnum.BarChart_Column
                ' Automatic scaling is turned off on both axes; DrawColumn sets Min, Max, Origin
                ' and the units by hand.
                C1Chart1.ChartArea.AxisX.AutoMajor = False
                C1Chart1.ChartArea.AxisX.AutoMax = False
                C1Chart1.ChartArea.AxisX.AutoMin = False
                C1Chart1.ChartArea.AxisX.AutoMinor = False
                C1Chart1.ChartArea.AxisX.AutoOrigin = False

                C1Chart1.ChartArea.AxisY.AutoMajor = False
                C1Chart1.ChartArea.AxisY.AutoMax = False
                C1Chart1.ChartArea.AxisY.AutoMin = False
                C1Chart1.ChartArea.AxisY.AutoMinor = False
                C1Chart1.ChartArea.AxisY.AutoOrigin = False

                ' Zero margins leave the chart area to be placed and sized explicitly by
                ' DrawColumn, around the header or legend.
                C1Chart1.ChartArea.Margins.Bottom = 0
                C1Chart1.ChartArea.Margins.Left = 0
                C1Chart1.ChartArea.Margins.Right = 0
                C1Chart1.ChartArea.Margins.Top = 0

                ' The legend starts at the top in one horizontal row; DrawColumn later moves it to
                ' the top-right and wraps the title to its left.
                C1Chart1.Legend.Compass = C1.Win.C1Chart.CompassEnum.North
                C1Chart1.Legend.Orientation = C1.Win.C1Chart.LegendOrientationEnum.Horizontal
                C1Chart1.Legend.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                C1Chart1.Legend.Style.Font = New Font("Verdana", 6, FontStyle.Regular, GraphicsUnit.Point)

                C1Chart1.Header.Style.Font = New Font("Verdana", 12, FontStyle.Bold, GraphicsUnit.Point)

                C1Chart1.ChartArea.AxisX.Font = New Font("Verdana", 6.5, FontStyle.Regular, GraphicsUnit.Point)
                C1Chart1.ChartArea.AxisY.Font = New Font("Verdana", 6.5, FontStyle.Regular, GraphicsUnit.Point)

                C1Chart1.ChartArea.AxisX.Text = Nothing
                C1Chart1.ChartArea.AxisY.Text = Nothing

                C1Chart1.ChartArea.AxisX.ForeColor = Color.Black
                C1Chart1.ChartArea.AxisY.ForeColor = Color.Black

                ' The X axis gets no grid or ticks, only category labels, while the Y axis gets a
                ' dark major grid and a light minor grid.
                C1Chart1.ChartArea.AxisX.GridMinor.Visible = False
                C1Chart1.ChartArea.AxisX.GridMajor.Visible = False

                C1Chart1.ChartArea.AxisX.TickMajor = C1.Win.C1Chart.TickMarksEnum.None
                C1Chart1.ChartArea.AxisX.TickMinor = C1.Win.C1Chart.TickMarksEnum.None

                C1Chart1.ChartArea.AxisY.GridMajor.Visible = True
                C1Chart1.ChartArea.AxisY.GridMajor.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                C1Chart1.ChartArea.AxisY.GridMajor.Color = Color.FromArgb(100, 100, 100)
                C1Chart1.ChartArea.AxisY.GridMinor.Visible = True
                C1Chart1.ChartArea.AxisY.GridMinor.Pattern = C1.Win.C1Chart.LinePatternEnum.Solid
                C1Chart1.ChartArea.AxisY.GridMinor.Color = Color.FromArgb(200, 200, 200)
                C1Chart1.ChartArea.AxisY.TickFactorMajor = 2

                C1Chart1.ChartArea.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.Solid

                C1Chart1.Style.Border.BorderStyle = C1.Win.C1Chart.BorderStyleEnum.None
                C1Chart1.Style.Border.Color = Color.Black
                C1Chart1.Style.Border.Thickness = 2
            Case Else
                MessageBox.Show("Chart type is not valid.", "Reports Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select


    End Sub

    ''' <summary>
    ''' DrawColumn sets each X value label's Color to Transparent, and this handler paints the label
    ''' text itself in the axis font and ForeColor. It splits the plot width into one equal cell per
    ''' label and centres the text in it. For example, a 360-pixel plot with 4 labels gives 90-pixel
    ''' cells at plot X + 0, 90, 180 and 270.
    ''' </summary>
    Private Sub C1Chart1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles C1Chart1.Paint
        With Me.C1Chart1.ChartArea.AxisX
            Dim nLabels As Integer = .ValueLabels.Count
            Dim Cellwidth As Integer = CInt(Math.Round(Me.C1Chart1.ChartArea.PlotArea.Size.Width / nLabels))
            Dim i As Integer
            For i = 0 To nLabels - 1
                Dim vl As C1.Win.C1Chart.ValueLabel = .ValueLabels(i)
                Dim r As Rectangle = vl.Rectangle
                ' An empty rectangle means the library has no layout for that label, so the label
                ' is skipped. Only X and Width are replaced, which keeps the library's vertical
                ' position and height.
                If Not r.IsEmpty Then
                    r.X = Me.C1Chart1.ChartArea.PlotArea.Location.X + i * Cellwidth
                    r.Width = Cellwidth
                    ' The brush and format are created for each label and disposed right after
                    ' drawing, so no GDI objects are held between paints.
                    Dim br As SolidBrush = New SolidBrush(.ForeColor)
                    Dim sf As New StringFormat
                    sf.Alignment = StringAlignment.Center
                    e.Graphics.DrawString(vl.Text, .Font, br, r, sf)
                    br.Dispose()
                    sf.Dispose()
                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' Sizes the control first, so DrawColumn's layout math reads the requested size, then builds
    ''' the chart and renders it at imageSize. Returns Nothing when the chart type has no drawing
    ''' routine; DrawColumn itself only ever returns True.
    ''' </summary>
    Public Function GetImage(ByVal imageSize As Size) As Image
        Dim success As Boolean = False

        C1Chart1.Size = imageSize

        Select Case _ChartType
            Case ChartTypeEnum.BarChart_Column
                success = DrawColumn()
            Case Else
                MessageBox.Show("Chart type is not valid.", "Reports Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select

        If success Then
            Return C1Chart1.GetImage(imageSize)
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Rebuilds the whole chart from the fields on each call. It clears old series and labels,
    ''' loads the data, sets the X and Y scales, places the legend, title and plot area, then
    ''' shortens the X labels. The order matters because each layout step reads sizes that are only
    ''' current after the previous RefreshChart.
    ''' </summary>
    Private Function DrawColumn() As Boolean
        Dim Label As String
        Dim Labels() As String
        Dim i As Integer
        Dim ch As Integer
        Dim S As Integer
        Dim XData() As Double
        Dim YData() As Double

        ' clear existing data'
        C1Chart1.ChartGroups(0).ChartData.SeriesList.Clear()

        'clear annotation'
        C1Chart1.ChartArea.AxisX.ValueLabels.Clear()

        ' One label per grid column. Labels is refilled from row 0 on every series pass, with the
        ' same values each time.
        ReDim Labels(_ChartData.GetUpperBound(1))

        Dim series As C1.Win.C1Chart.ChartDataSeries

        ' S starts at 1 because row 0 holds labels, not values.
        For S = 1 To _ChartData.GetUpperBound(0)
            series = C1Chart1.ChartGroups(0).ChartData.SeriesList.AddNewSeries()
            ' For one exact title string, the first series gets a literal label instead of its
            ' SeriesOption label.
            If _Title = "Lamb & Wool Kgs Produced per Hectare" And S = 1 Then
                series.Label = "Lamb"
            Else
                series.Label = CType(_SeriesOptions(S - 1), SeriesOption).Label
            End If

            series.FillStyle.Color1 = CType(_SeriesOptions(S - 1), SeriesOption).Color

            ReDim XData(_ChartData.GetUpperBound(1))
            ReDim YData(_ChartData.GetUpperBound(1))

            For i = 0 To _ChartData.GetUpperBound(1)

                Labels(i) = _ChartData(0, i)

                ' Category i is plotted at X = i, so categories sit on whole numbers that the X
                ' range set below centres.
                XData(i) = i

                ' Percentage cells are stored as fractions, e.g. "45" becomes 0.45, to match the
                ' "0%" axis format, which multiplies by 100 for display.
                If _IsPercentage Then
                    YData(i) = Val(_ChartData(S, i)) / 100
                Else
                    YData(i) = Val(_ChartData(S, i))
                End If

            Next

            series.X.CopyDataIn(XData)
            series.Y.CopyDataIn(YData)
        Next

        ' Each label is keyed by its category index so it lines up with X = ch. Its colour is set
        ' to Transparent, and C1Chart1_Paint draws the text.
        For ch = 0 To (Labels.Length - 1)
            C1Chart1.ChartArea.AxisX.ValueLabels.Add(ch, Labels(ch))
            C1Chart1.ChartArea.AxisX.ValueLabels(ch).Color = Color.Transparent
        Next

        C1Chart1.ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.ValueLabels
        C1Chart1.ChartArea.Inverted = False

        ' Data Series Type'
        C1Chart1.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
        C1Chart1.ChartGroups(0).Stacked = _Stacked
        ' Clusters narrow as categories grow. With more than 7 categories the width is 99 - n,
        ' e.g. 10 gives 89. Otherwise it is 99 - (5 - n/2) * n, e.g. 4 gives 99 - 3 * 4 = 87 and 1
        ' gives 94.5.
        If _ChartData.GetUpperBound(1) > 6 Then
            C1Chart1.ChartGroups(0).Bar.ClusterWidth = 99 - (_ChartData.GetUpperBound(1) + 1)
        Else
            C1Chart1.ChartGroups(0).Bar.ClusterWidth = 99 - (5 - (_ChartData.GetUpperBound(1) + 1) * 0.5) * (_ChartData.GetUpperBound(1) + 1)
        End If


        ' Chart title text'
        C1Chart1.Header.Text = _Title

        'Check Title is not empty'
        C1Chart1.Header.Visible = (_Title.Length <> 0)

        ' Legend info'
        C1Chart1.Legend.Visible = IIf(_DrawLegend = True And _ChartData.GetUpperBound(0) > 1, True, False)

        C1Chart1.BackColor = _BackColor


        ' X-Axis scale - Manual scale setting'
        If _ChartData.GetUpperBound(1) = 0 Then
            ' A single category gets the range -1 to 1. Otherwise the range runs half a unit past
            ' each end, e.g. 4 categories give -0.5 to 3.5, so each bar is centred on its
            ' whole-number X.
            C1Chart1.ChartArea.AxisX.Min = -1
            C1Chart1.ChartArea.AxisX.Max = 1
        Else
            C1Chart1.ChartArea.AxisX.Min = -0.5
            C1Chart1.ChartArea.AxisX.Max = _ChartData.GetUpperBound(1) + 0.5
        End If
        C1Chart1.ChartArea.AxisX.Origin = C1Chart1.ChartArea.AxisX.Min


        'Y-Axis Scale'
        _VerticalMaxValue = 0
        ' The reset matters. CheckHighScaleValue recomputes only when the max is 0, and it grows
        ' the limits from their current values, so both start at 0 and the range always includes
        ' zero.
        _VerticalMinValue = 0
        _VerticalMajorTickInterval = 0
        _VerticalMinorTickInterval = 0

        ' Raw data limits come first; GetScales then rounds them to a table bound and picks the
        ' tick steps.
        CheckHighScaleValue()
        GetScales()

        If (_VerticalMaxValue <> 0) Then
            ' Nonzero bounds are pushed out by 1e-8, so a bound equal to a tick value, e.g. 40,
            ' becomes 40.00000001 and the tick at 40 falls strictly inside the range.
            _VerticalMaxValue += 0.00000001
        End If
        If (_VerticalMinValue <> 0) Then
            _VerticalMinValue -= 0.00000001
        End If

        If _IsPercentage Then
            ' The scale moves to fraction units along with the data, e.g. a max of 50 becomes 0.5
            ' and a major step of 10 becomes 0.1.
            _VerticalMaxValue /= 100
            _VerticalMinValue /= 100
            _VerticalMajorTickInterval /= 100
            _VerticalMinorTickInterval /= 100
        End If

        C1Chart1.ChartArea.AxisY.Min = _VerticalMinValue

        C1Chart1.ChartArea.AxisY.Origin = _VerticalMinValue

        ' With negatives the axis starts below zero, so a value label at 0 with a grid line marks
        ' the zero line. Mixed annotation is selected so that label shows along with the axis
        ' numbers.
        If _VerticalMinValue < 0 Then
            'zero line
            C1Chart1.ChartArea.AxisY.AnnoMethod = C1.Win.C1Chart.AnnotationMethodEnum.Mixed

            Dim vl As C1.Win.C1Chart.ValueLabel = C1Chart1.ChartArea.AxisY.ValueLabels.AddNewLabel()
            vl.NumericValue = 0.0#
            vl.GridLine = True
        End If
        'major tick interval (scale interval marks)
        If _IsPercentage Then
            C1Chart1.ChartArea.AxisY.Max = _VerticalMaxValue
            C1Chart1.ChartArea.AxisY.UnitMajor = _VerticalMajorTickInterval
        Else
            ' Outside percentage mode, CInt rounds Max and UnitMajor to whole numbers and so drops
            ' the 1e-8 nudge, e.g. 40.00000001 becomes 40. Percentage values are kept fractional
            ' because CInt would turn 0.5 into 0.
            C1Chart1.ChartArea.AxisY.Max = CInt(_VerticalMaxValue)
            C1Chart1.ChartArea.AxisY.UnitMajor = CInt(_VerticalMajorTickInterval)

        End If

        'minor tick interval (scale small intervals marks)
        C1Chart1.ChartArea.AxisY.UnitMinor = _VerticalMinorTickInterval

        ' Currency takes precedence over percentage for the axis format when both flags are set.
        If _IsCurrency Then
            C1Chart1.ChartArea.AxisY.AnnoFormat = C1.Win.C1Chart.FormatEnum.Custom
            C1Chart1.ChartArea.AxisY.AnnoFormatString = "$0"
        ElseIf _IsPercentage Then
            C1Chart1.ChartArea.AxisY.AnnoFormat = C1.Win.C1Chart.FormatEnum.Custom
            C1Chart1.ChartArea.AxisY.AnnoFormatString = "0%"
        Else
            C1Chart1.ChartArea.AxisY.AnnoFormat = C1.Win.C1Chart.FormatEnum.No
        End If

        ' Renders once so Legend.Size and Header.Size reflect the new text before they are used
        ' for positioning.
        RefreshChart()

        'now we have to make sure our title is split correctly'
        'and only as many lines as necessary.'
        If _DrawLegend = True And _ChartData.GetUpperBound(0) > 1 Then
            ' The legend goes top-right, inset by 2.3% of the width from the right and 1.3% of the
            ' height from the top. For example, on an 800 x 350 control with a 200-pixel legend it
            ' lands at (582, 5).
            C1Chart1.Legend.Location = New System.Drawing.Point(CInt((C1Chart1.Size.Width - C1Chart1.Legend.Size.Width) - (C1Chart1.Size.Width * 0.023)), CInt(C1Chart1.Size.Height * 0.013))
            If (C1Chart1.Header.Visible) Then
                ' Wraps the title a word at a time until it fits left of the legend, or until
                ' wrapping changes it no more. Each pass must re-render so Header.Size is current.
                While (C1Chart1.Header.Size.Width > (C1Chart1.Size.Width - C1Chart1.Legend.Size.Width - (C1Chart1.Size.Width * 0.023))) And SplitTitle(C1Chart1.Header.Text) <> C1Chart1.Header.Text
                    C1Chart1.Header.Text = SplitTitle(C1Chart1.Header.Text)
                    RefreshChart()
                End While
                ' The title is centred in the space left of the legend, at y = 2; for example, a
                ' legend at x 582 and a title 300 wide give x 141.
                C1Chart1.Header.Location = New System.Drawing.Point(CInt(((C1Chart1.Legend.Location.X - C1Chart1.Header.Size.Width) / 2)), 2)
            End If

            ' When the title was wrapped, the plot area starts below the title; otherwise it
            ' starts below the legend. Either way it keeps 10 pixels at each side and 5 at the
            ' bottom.
            If C1Chart1.Header.Text.Contains(System.Environment.NewLine) Then
                C1Chart1.ChartArea.Location = New Point(10, C1Chart1.Header.Location.Y + C1Chart1.Header.Size.Height)
                C1Chart1.ChartArea.Size = New Size(C1Chart1.Size.Width - 20, C1Chart1.Size.Height - C1Chart1.Header.Location.Y - C1Chart1.Header.Size.Height - 5)
            Else
                C1Chart1.ChartArea.Location = New Point(10, C1Chart1.Legend.Location.Y + C1Chart1.Legend.Size.Height)
                C1Chart1.ChartArea.Size = New Size(C1Chart1.Size.Width - 20, C1Chart1.Size.Height - C1Chart1.Legend.Location.Y - C1Chart1.Legend.Size.Height - 5)
            End If
        Else
            If (C1Chart1.Header.Visible) Then
                ' Without a legend the title may use the full width less 10 pixels before it
                ' wraps, and it is then centred across the control.
                While (C1Chart1.Header.Size.Width > C1Chart1.Size.Width - 10) And SplitTitle(C1Chart1.Header.Text) <> C1Chart1.Header.Text
                    C1Chart1.Header.Text = SplitTitle(C1Chart1.Header.Text)
                    RefreshChart()
                End While
                C1Chart1.Header.Location = New System.Drawing.Point(CInt(((C1Chart1.Size.Width - C1Chart1.Header.Size.Width) / 2)), 2)
            End If
            C1Chart1.ChartArea.Location = New Point(10, C1Chart1.Header.Location.Y + C1Chart1.Header.Size.Height)
            C1Chart1.ChartArea.Size = New Size(C1Chart1.Size.Width - 20, C1Chart1.Size.Height - C1Chart1.Header.Location.Y - C1Chart1.Header.Size.Height - 5)
        End If

        ' Renders so PlotArea reflects the new ChartArea bounds before the per-category width is
        ' measured.
        RefreshChart()

        'now with the correct size we can start formatting X axis values'
        ch = CInt(Math.Round(C1Chart1.ChartArea.PlotArea.Size.Width / (_ChartData.GetUpperBound(1) + 1)))

        ' ch now holds the pixel width per category, e.g. 360 / 4 = 90. S is a shortening stage
        ' set once here, not per label, so a later label starts at the stage an earlier one
        ' reached.
        S = 1
        For i = 0 To _ChartData.GetUpperBound(1)
            'make sure there are no double spaces'
            C1Chart1.ChartArea.AxisX.ValueLabels(i).Text = C1Chart1.ChartArea.AxisX.ValueLabels(i).Text.Replace("  ", " ")
            ' Each pass applies the current stage and re-renders so Rectangle.Width is measured
            ' again. Stage 1 wraps a word at a time with SplitTitle until that stops changing the
            ' text. Stage 2 applies ConvertTo2Lines once. Stage 3 cuts the text into 5-character
            ' lines until that stops changing it.
            While C1Chart1.ChartArea.AxisX.ValueLabels(i).Rectangle.Width > ch
                Select Case S
                    Case 1
                        Label = SplitTitle(C1Chart1.ChartArea.AxisX.ValueLabels(i).Text)
                        If Not Label = C1Chart1.ChartArea.AxisX.ValueLabels(i).Text Then
                            C1Chart1.ChartArea.AxisX.ValueLabels(i).Text = Label
                        Else : S = 2
                        End If
                    Case 2
                        C1Chart1.ChartArea.AxisX.ValueLabels(i).Text = ConvertTo2Lines(C1Chart1.ChartArea.AxisX.ValueLabels(i).Text)
                        S = 3
                    Case 3
                        Label = ConvertTo5CharLines(C1Chart1.ChartArea.AxisX.ValueLabels(i).Text)
                        If Not Label = C1Chart1.ChartArea.AxisX.ValueLabels(i).Text Then
                            C1Chart1.ChartArea.AxisX.ValueLabels(i).Text = Label
                        Else
                            ' When even 5-character lines don't fit, every label becomes its
                            ' 1-based category number, and the remaining labels are not checked.
                            For ch = 0 To _ChartData.GetUpperBound(1)
                                C1Chart1.ChartArea.AxisX.ValueLabels(ch).Text = (ch + 1).ToString
                            Next
                            RefreshChart()
                            GoTo NoMoreChecking
                        End If
                End Select
                RefreshChart()
            End While

            ' Every label that gets this far goes through ConvertTo2Lines, whether or not it
            ' needed shortening.
            C1Chart1.ChartArea.AxisX.ValueLabels(i).Text = ConvertTo2Lines(C1Chart1.ChartArea.AxisX.ValueLabels(i).Text)
            RefreshChart()
        Next

NoMoreChecking:

        Return True

    End Function

    ''' <summary>
    ''' Renders an image only to force layout, then disposes it. The size depends on _ChartSize (400
    ''' x 350 or 800 x 350), not on the size passed to GetImage, and any other _ChartSize value
    ''' renders nothing.
    ''' </summary>
    Private Sub RefreshChart()
        Select Case _ChartSize
            Case ChartSizeEnum.Square
                Dim img As Image = C1Chart1.GetImage(New Size(400, 350))
                If img IsNot Nothing Then
                    img.Dispose()
                End If
            Case ChartSizeEnum.Wide
                Dim img As Image = C1Chart1.GetImage(New Size(800, 350))
                If img IsNot Nothing Then
                    img.Dispose()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Moves the last word onto a new line and rejoins any earlier line break with a space, so each
    ''' call moves the break one word left. For example, "A B C" gives "A B" + newline + "C", then
    ''' "A" + newline + "B C". Text with no space makes Substring throw, and the catch returns the
    ''' text unchanged, which ends the callers' loops.
    ''' </summary>
    Private Shared Function SplitTitle(ByVal title As String) As String
        Try
            Dim firstLine As String = title.Substring(0, title.LastIndexOf(" "))
            Dim secondLine As String
            If title.Contains(Environment.NewLine) Then
                secondLine = title.Substring(title.LastIndexOf(" ") + 1, (title.Length - title.LastIndexOf(" ")) - 1).Replace(Environment.NewLine, " ")
            Else
                secondLine = title.Substring(title.LastIndexOf(" ") + 1, (title.Length - title.LastIndexOf(" ")) - 1)
            End If


            Return firstLine + Environment.NewLine + secondLine
        Catch ex As Exception
            Return title
        End Try
    End Function

    ''' <summary>
    ''' Returns the value unchanged when Split gives fewer than 3 pieces. Otherwise it keeps only
    ''' the first two pieces, joined with no separator, and drops the rest.
    ''' </summary>
    Private Shared Function ConvertTo2Lines(ByVal value As String) As String
        Dim labels() As String = value.Split(Environment.NewLine)

        If labels.Length < 3 Then
            Return value
        Else
            Return labels(0) + labels(1)
        End If
    End Function


    ''' <summary>
    ''' Flattens the label to one line, then keeps at most 10 characters as two lines of 5. For
    ''' example, "Wool sold" (9 characters) gives "Wool " + newline + "sold", and a 12-character
    ''' text gives its first 10 characters split 5 and 5. Text of 5 or fewer characters comes back
    ''' unchanged as one line.
    ''' </summary>
    Private Shared Function ConvertTo5CharLines(ByVal value As String) As String
        'first remove Space newline and double spaces'
        Dim labelText As String = value.Replace(Environment.NewLine, " ").Replace("  ", " ")
        If labelText.Length > 9 Then
            Return labelText.Substring(0, 5) + Environment.NewLine + labelText.Substring(5, 5)
        ElseIf labelText.Length < 6 Then
            Return labelText.Substring(0, labelText.Length)
        Else
            Return labelText.Substring(0, 5) + Environment.NewLine + labelText.Substring(5, labelText.Length - 5)
        End If

    End Function

    ''' <summary>
    ''' In a stacked chart the limits come from each category's total. A negative cell offset by
    ''' positives in the same category therefore does not lower the min. Val reads a cell that is
    ''' not a number as 0, as the plotted data does.
    ''' </summary>
    Private Sub CheckHighScaleValue()

        Dim value As Double

        ' Runs only when no max is set; DrawColumn always clears it before calling.
        If _VerticalMaxValue = 0 Then


            For S As Integer = 1 To _ChartData.GetUpperBound(0)
                For i As Integer = 0 To _ChartData.GetUpperBound(1)
                    ' In stacked mode each category total is computed once per series row, giving
                    ' the same totals each time.
                    If (_Stacked = True) Then
                        'Get the max Value'
                        value = getMaxValue(i)
                        If _VerticalMaxValue < value Then
                            _VerticalMaxValue = value
                        End If
                        'Get the min Value'
                        If _VerticalMinValue > value Then
                            _VerticalMinValue = value
                        End If
                    Else
                        If _VerticalMaxValue < Val(_ChartData(S, i)) Then
                            _VerticalMaxValue = Val(_ChartData(S, i))
                        End If

                        If _VerticalMinValue > Val(_ChartData(S, i)) Then
                            _VerticalMinValue = Val(_ChartData(S, i))
                        End If
                    End If
                Next
            Next


            If _VerticalMinValue < 0 Then
                _VerticalMajorTickInterval *= 2
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rounds the raw limits to a bound from getScaleValues and sets the tick steps, choosing among
    ''' three cases by sign. When there are no values above or below zero, no case applies and every
    ''' bound and step stays 0.
    ''' </summary>
    Private Sub GetScales()
        Dim tickInterval As Integer
        Dim smallTicksInterval As Double

        If _VerticalMinValue = 0 And _VerticalMaxValue > 0 Then
            getScaleValues(_VerticalMaxValue, tickInterval, smallTicksInterval, False)
            _VerticalMajorTickInterval = tickInterval
            _VerticalMinorTickInterval = smallTicksInterval
        End If

        ' With only negatives, the magnitude is rounded as a positive number and the sign is
        ' restored, e.g. -37 becomes -40 with steps 5 and 1.
        If _VerticalMinValue < 0 And _VerticalMaxValue = 0 Then
            _VerticalMinValue *= -1
            getScaleValues(_VerticalMinValue, tickInterval, smallTicksInterval, False)
            _VerticalMajorTickInterval = tickInterval
            _VerticalMinorTickInterval = smallTicksInterval
            _VerticalMinValue *= -1
        End If

        ' With mixed signs, both sides are rounded, the larger magnitude supplies the tick steps,
        ' and the other bound moves out to a multiple of the major step. For example, with 37 and
        ' -12, 37 rounds to 40 with steps 5 and 2, and -12 rounds to -16. Since 40 is larger, -16
        ' Mod 5 is -1 in VB, so the min falls by 5 - 1 = 4 to -20.
        If _VerticalMinValue < 0 And _VerticalMaxValue > 0 Then
            'when you have the max go first'
            getScaleValues(_VerticalMaxValue, tickInterval, smallTicksInterval, True)
            If (_VerticalMaxValue >= _VerticalMinValue * -1) Then
                _VerticalMajorTickInterval = tickInterval
                _VerticalMinorTickInterval = smallTicksInterval

            End If
            _VerticalMinValue *= -1
            getScaleValues(_VerticalMinValue, tickInterval, smallTicksInterval, False)
            _VerticalMinValue *= -1

            ' An example where the min is larger: 12 and -30 round to 16 and -30 with steps 5 and
            ' 1, and 16 Mod 5 is 1, so the max rises by 4 to 20.
            If _VerticalMaxValue < _VerticalMinValue * -1 Then
                _VerticalMajorTickInterval = tickInterval
                _VerticalMinorTickInterval = smallTicksInterval
                If (_VerticalMaxValue Mod _VerticalMajorTickInterval <> 0) Then
                    _VerticalMaxValue += _VerticalMajorTickInterval - (_VerticalMaxValue Mod _VerticalMajorTickInterval)
                End If
            Else
                If (_VerticalMinValue Mod _VerticalMajorTickInterval <> 0) Then
                    _VerticalMinValue -= (_VerticalMajorTickInterval + (_VerticalMinValue Mod _VerticalMajorTickInterval))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rounds a magnitude up to the next bound in a fixed table and returns that bound's major and
    ''' minor steps through the ByRef arguments, overwriting maxValue. hasNegatives picks a coarser
    ''' minor step. For example, 37 gives 40 with steps 5 and 1 (2 with negatives). An input of 0,
    ''' or anything above 100,000,000, gives 0 for all three, and a negative input falls into the Is
    ''' &lt;= 5 case.
    ''' </summary>
    Private Shared Sub getScaleValues(ByRef maxValue As Double, ByRef bigTick As Integer, ByRef smallTick As Double, ByVal hasNegatives As Boolean)

        Select Case maxValue
            Case 0
                maxValue = 0
                bigTick = 0
                smallTick = 0

            Case Is <= 5
                maxValue = 5
                bigTick = 1
                smallTick = 0.2
                If (hasNegatives) Then
                    smallTick = 0.5
                End If

            Case Is <= 10
                maxValue = 10
                bigTick = 1
                smallTick = 0.5
                If (hasNegatives) Then
                    smallTick = 1
                End If
            Case Is <= 16
                maxValue = 16
                bigTick = 2
                smallTick = 0.5
                If (hasNegatives) Then
                    smallTick = 1
                End If
            Case Is <= 20
                maxValue = 20
                bigTick = 2
                smallTick = 1
                If (hasNegatives) Then
                    smallTick = 2
                End If

            Case Is <= 25
                maxValue = 25
                bigTick = 5
                smallTick = 1
                If (hasNegatives) Then
                    smallTick = 2
                End If

            Case Is <= 30
                maxValue = 30
                bigTick = 5
                smallTick = 1
                If (hasNegatives) Then
                    smallTick = 2
                End If

            Case Is <= 40
                maxValue = 40
                bigTick = 5
                smallTick = 1
                If (hasNegatives) Then
                    smallTick = 2
                End If

            Case Is <= 50
                maxValue = 50
                bigTick = 10
                smallTick = 2
                If (hasNegatives) Then
                    smallTick = 5
                End If

            Case Is <= 70
                maxValue = 70
                bigTick = 10
                smallTick = 2
                If (hasNegatives) Then
                    smallTick = 5
                End If

            Case Is <= 100
                maxValue = 100
                bigTick = 10
                smallTick = 5
                If (hasNegatives) Then
                    smallTick = 10
                End If

            Case Is <= 160
                maxValue = 160
                bigTick = 20
                smallTick = 5
                If (hasNegatives) Then
                    smallTick = 10
                End If
            Case Is <= 200
                maxValue = 200
                bigTick = 20
                smallTick = 10
                If (hasNegatives) Then
                    smallTick = 20
                End If

            Case Is <= 300
                maxValue = 300
                bigTick = 50
                smallTick = 10
                If (hasNegatives) Then
                    smallTick = 25
                End If

            Case Is <= 400
                maxValue = 400
                bigTick = 50
                smallTick = 10
                If (hasNegatives) Then
                    smallTick = 25
                End If

            Case Is <= 500
                maxValue = 500
                bigTick = 100
                smallTick = 20
                If (hasNegatives) Then
                    smallTick = 50
                End If

            Case Is <= 600
                maxValue = 600
                bigTick = 100
                smallTick = 20
                If (hasNegatives) Then
                    smallTick = 30
                End If

            Case Is <= 800
                maxValue = 800
                bigTick = 100
                smallTick = 25
                If (hasNegatives) Then
                    smallTick = 32
                End If

            Case Is <= 1000
                maxValue = 1000
                bigTick = 100
                smallTick = 50
                If (hasNegatives) Then
                    smallTick = 50
                End If

            Case Is <= 1600
                maxValue = 1600
                bigTick = 200
                smallTick = 50
                If (hasNegatives) Then
                    smallTick = 100
                End If

            Case Is <= 2000
                maxValue = 2000
                bigTick = 200
                smallTick = 100
                If (hasNegatives) Then
                    smallTick = 200
                End If

            Case Is <= 2400
                maxValue = 2400
                bigTick = 400
                smallTick = 100
                If (hasNegatives) Then
                    smallTick = 200
                End If

            Case Is <= 3000
                maxValue = 3000
                bigTick = 500
                smallTick = 100
                If (hasNegatives) Then
                    smallTick = 250
                End If

            Case Is <= 4000
                maxValue = 4000
                bigTick = 500
                smallTick = 100
                If (hasNegatives) Then
                    smallTick = 250
                End If

            Case Is <= 5000
                maxValue = 5000
                bigTick = 1000
                smallTick = 200
                If (hasNegatives) Then
                    smallTick = 500
                End If

            Case Is <= 6000
                maxValue = 6000
                bigTick = 1000
                smallTick = 200
                If (hasNegatives) Then
                    smallTick = 500
                End If

            Case Is <= 8000
                maxValue = 8000
                bigTick = 1000
                smallTick = 250
                If (hasNegatives) Then
                    smallTick = 500
                End If

            Case Is <= 10000
                maxValue = 10000
                bigTick = 1000
                smallTick = 500
                If (hasNegatives) Then
                    smallTick = 1000
                End If

            Case Is <= 16000
                maxValue = 16000
                bigTick = 2000
                smallTick = 500
                If (hasNegatives) Then
                    smallTick = 1000
                End If

            Case Is <= 20000
                maxValue = 20000
                bigTick = 2000
                smallTick = 1000
                If (hasNegatives) Then
                    smallTick = 2000
                End If

            Case Is <= 40000
                maxValue = 40000
                bigTick = 5000
                smallTick = 1000
                If (hasNegatives) Then
                    smallTick = 2000
                End If

            Case Is <= 60000
                maxValue = 60000
                bigTick = 10000
                smallTick = 2000
                If (hasNegatives) Then
                    smallTick = 5000
                End If

            Case Is <= 100000
                maxValue = 100000
                bigTick = 10000
                smallTick = 5000
                If (hasNegatives) Then
                    smallTick = 10000
                End If

            Case Is <= 160000
                maxValue = 160000
                bigTick = 20000
                smallTick = 5000
                If (hasNegatives) Then
                    smallTick = 10000
                End If

            Case Is <= 200000
                maxValue = 200000
                bigTick = 20000
                smallTick = 10000
                If (hasNegatives) Then
                    smallTick = 20000
                End If

            Case Is <= 300000
                maxValue = 300000
                bigTick = 50000
                smallTick = 10000
                If (hasNegatives) Then
                    smallTick = 25000
                End If

            Case Is <= 500000
                maxValue = 500000
                bigTick = 100000
                smallTick = 20000
                If (hasNegatives) Then
                    smallTick = 50000
                End If

            Case Is <= 600000
                maxValue = 600000
                bigTick = 100000
                smallTick = 20000
                If (hasNegatives) Then
                    smallTick = 50000
                End If

            Case Is <= 800000
                maxValue = 800000
                bigTick = 100000
                smallTick = 20000
                If (hasNegatives) Then
                    smallTick = 50000
                End If

            Case Is <= 1000000
                maxValue = 1000000
                bigTick = 100000
                smallTick = 50000
                If (hasNegatives) Then
                    smallTick = 100000
                End If

            Case Is <= 1600000
                maxValue = 1600000
                bigTick = 200000
                smallTick = 50000
                If (hasNegatives) Then
                    smallTick = 100000
                End If

            Case Is <= 2000000
                maxValue = 2000000
                bigTick = 200000
                smallTick = 100000
                If (hasNegatives) Then
                    smallTick = 200000
                End If

            Case Is <= 3000000
                maxValue = 3000000
                bigTick = 500000
                smallTick = 100000
                If (hasNegatives) Then
                    smallTick = 250000
                End If

            Case Is <= 5000000
                maxValue = 5000000
                bigTick = 1000000
                smallTick = 200000
                If (hasNegatives) Then
                    smallTick = 500000
                End If

            Case Is <= 10000000
                maxValue = 10000000
                bigTick = 1000000
                smallTick = 500000
                If (hasNegatives) Then
                    smallTick = 1000000
                End If

            Case Is <= 20000000
                maxValue = 20000000
                bigTick = 2000000
                smallTick = 1000000
                If (hasNegatives) Then
                    smallTick = 2000000
                End If

            Case Is <= 40000000
                maxValue = 40000000
                bigTick = 5000000
                smallTick = 1000000
                If (hasNegatives) Then
                    smallTick = 2500000
                End If

            Case Is <= 60000000
                maxValue = 60000000
                bigTick = 10000000
                smallTick = 2000000
                If (hasNegatives) Then
                    smallTick = 5000000
                End If

            Case Is <= 100000000
                maxValue = 100000000
                bigTick = 10000000
                smallTick = 5000000
                If (hasNegatives) Then
                    smallTick = 10000000
                End If

            Case Else
                maxValue = 0
                bigTick = 0
                smallTick = 0

        End Select
    End Sub

    ''' <summary>
    ''' Sums all series in one category to get its stacked height.
    ''' </summary>
    Private Function getMaxValue(ByVal index As Integer) As Double
        Dim total As Double = 0
        ' Starts at row 1, so the label row is not summed.
        For S As Integer = 1 To _ChartData.GetUpperBound(0)
            total += Val(_ChartData(S, index))
        Next
        Return total
    End Function
#Region "Properties"
    ''' <summary>
    ''' The properties are write-only and only stored; DrawColumn reads them, so they must be set
    ''' before GetImage. This one divides the data and the Y scale by 100 and formats Y labels with
    ''' "0%".
    ''' </summary>
    Public WriteOnly Property IsPercentage() As Boolean
        Set(ByVal value As Boolean)
            _IsPercentage = value
        End Set
    End Property
    ''' <summary>
    ''' Formats Y labels as "$0". It wins over IsPercentage for the label format, though percentage
    ''' mode still scales the data.
    ''' </summary>
    Public WriteOnly Property IsCurrency() As Boolean
        Set(ByVal value As Boolean)
            _IsCurrency = value
        End Set
    End Property
    ''' <summary>
    ''' The legend appears only when this is set and the grid has at least two series rows
    ''' (GetUpperBound(0) &gt; 1).
    ''' </summary>
    Public WriteOnly Property DrawLegend() As Boolean
        Set(ByVal value As Boolean)
            _DrawLegend = value
        End Set
    End Property
    ''' <summary>
    ''' An empty title hides the header; a title that is too wide is wrapped with SplitTitle.
    ''' </summary>
    Public WriteOnly Property Title() As String
        Set(ByVal value As String)
            _Title = value
        End Set
    End Property

    Public WriteOnly Property Stacked() As Boolean
        Set(ByVal value As Boolean)
            _Stacked = value
        End Set
    End Property

    ''' <summary>
    ''' DrawColumn reads this grid's bounds without a null check, so it must be set before GetImage.
    ''' </summary>
    Public WriteOnly Property ChartData() As String(,)
        Set(ByVal value As String(,))
            _ChartData = value
        End Set
    End Property

    Public WriteOnly Property SeriesOptions() As ArrayList
        Set(ByVal value As ArrayList)
            _SeriesOptions = value
        End Set
    End Property

    Public WriteOnly Property ChartSize() As ChartSizeEnum
        Set(ByVal value As ChartSizeEnum)
            _ChartSize = value
        End Set
    End Property
#End Region

    ' Enums'
    Public Enum ChartTypeEnum
        ''' <summary>
        ''' The only member; the constructor styles only this type and GetImage draws only this
        ''' type.
        ''' </summary>
        BarChart_Column
    End Enum

    Public Enum ChartSizeEnum
        ''' <summary>
        ''' RefreshChart lays out at 400 x 350 for Square and at 800 x 350 for Wide.
        ''' </summary>
        Square
        Wide
    End Enum
End Class
