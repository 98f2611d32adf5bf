' Stand-in for the chart control C1.Win.C1Chart, which is not to be had here. GetImage lays out
' and draws a plain picture of what Chart.vb sets (header, legend, Y grid and annotations, the
' bars, the X value labels), then raises Paint so that Chart.vb can draw over it.
Imports System.Collections.ObjectModel

Namespace C1.Win.C1Chart

    Public Enum CompassEnum
        North
    End Enum

    Public Enum LegendOrientationEnum
        Horizontal
    End Enum

    Public Enum BorderStyleEnum
        None
        Solid
    End Enum

    Public Enum LinePatternEnum
        Solid
    End Enum

    Public Enum TickMarksEnum
        None
    End Enum

    Public Enum AnnotationMethodEnum
        ValueLabels
        Mixed
    End Enum

    Public Enum FormatEnum
        No
        Custom
    End Enum

    Public Enum Chart2DTypeEnum
        Bar
    End Enum

    Public Class Border
        Public Property BorderStyle As BorderStyleEnum
        Public Property Color As Color
        Public Property Thickness As Integer
    End Class

    Public Class Style
        ''' <summary>
        ''' This stub never draws the border, whatever it is set to.
        ''' </summary>
        Public ReadOnly Property Border As New Border()
        Public Property Font As Font = New Font("Verdana", 8)
    End Class

    Public Class Margins
        Public Property Top As Integer
        Public Property Bottom As Integer
        Public Property Left As Integer
        Public Property Right As Integer
    End Class

    Public Class GridLine
        Public Property Visible As Boolean
        Public Property Pattern As LinePatternEnum
        Public Property Color As Color
    End Class

    Public Class ValueLabel
        Public Property NumericValue As Double
        Public Property Text As String = ""
        Public Property Color As Color = Color.Black
        Public Property GridLine As Boolean
        ''' <summary>Where the last layout put the label; empty when its value is off the axis.</summary>
        Public Property Rectangle As Rectangle
    End Class

    Public Class ValueLabels
        Inherits Collection(Of ValueLabel)

        Public Overloads Sub Add(ByVal value As Double, ByVal text As String)
            Add(New ValueLabel With {.NumericValue = value, .Text = text})
        End Sub

        Public Function AddNewLabel() As ValueLabel
            Dim label As New ValueLabel()
            Add(label)
            Return label
        End Function
    End Class

    Public Class Axis
        Public Property AutoMajor As Boolean = True
        ''' <summary>
        ''' The Auto flags are stored but never read. Layout and drawing use Min, Max and UnitMajor
        ''' exactly as set, where the library computes them from the data when a flag is True.
        ''' </summary>
        Public Property AutoMax As Boolean = True
        Public Property AutoMin As Boolean = True
        Public Property AutoMinor As Boolean = True
        Public Property AutoOrigin As Boolean = True
        Public Property Font As Font = New Font("Verdana", 8)
        Public Property Text As String
        Public Property ForeColor As Color = Color.Black
        Public ReadOnly Property GridMajor As New GridLine()
        Public ReadOnly Property GridMinor As New GridLine()
        Public Property TickMajor As TickMarksEnum
        Public Property TickMinor As TickMarksEnum
        Public Property TickFactorMajor As Integer
        Public Property Min As Double
        Public Property Max As Double
        Public Property Origin As Double
        Public Property UnitMajor As Double
        Public Property UnitMinor As Double
        ''' <summary>
        ''' AnnoMethod is not read: the Y axis always gets numeric annotations and the X axis only
        ''' its value labels, where the library chooses by AnnoMethod.
        ''' </summary>
        Public Property AnnoMethod As AnnotationMethodEnum
        Public Property AnnoFormat As FormatEnum
        Public Property AnnoFormatString As String = ""
        Public ReadOnly Property ValueLabels As New ValueLabels()

        ''' <summary>The annotations at UnitMajor steps from Min to Max.</summary>
        Friend Function Annotations() As List(Of KeyValuePair(Of Double, String))
            Dim result As New List(Of KeyValuePair(Of Double, String))
            Dim steps As Integer = If(UnitMajor > 0, CInt(Math.Min(1000, Math.Floor((Max - Min) / UnitMajor + 0.000001))), 0)
            For i As Integer = 0 To steps
                Dim value As Double = Math.Round(Min + i * UnitMajor, 6)
                result.Add(New KeyValuePair(Of Double, String)(value, If(AnnoFormat = FormatEnum.Custom, value.ToString(AnnoFormatString), value.ToString())))
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' A placed part of the chart: its Location and Size where set, else where the layout put it.
    ''' </summary>
    Public Class ChartPart
        Private _locationSet, _sizeSet As Boolean
        Private _location As Point
        Private _size As Size

        Public ReadOnly Property Style As New Style()

        Public Property Location As Point
            Get
                Return _location
            End Get
            Set(ByVal value As Point)
                _location = value
                _locationSet = True
            End Set
        End Property

        Public Property Size As Size
            Get
                Return _size
            End Get
            Set(ByVal value As Size)
                _size = value
                _sizeSet = True
            End Set
        End Property

        Friend Sub PlaceAt(ByVal auto As Point)
            If Not _locationSet Then _location = auto
        End Sub

        Friend Sub SizeTo(ByVal auto As Size)
            If Not _sizeSet Then _size = auto
        End Sub
    End Class

    Public Class Title
        Inherits ChartPart
        Public Property Visible As Boolean = True
        Public Property Text As String = ""
    End Class

    Public Class Legend
        Inherits ChartPart
        Public Property Visible As Boolean = True
        ''' <summary>
        ''' Compass and Orientation are not read: the legend is always one horizontal row, centred
        ''' under the header, where the library places it by Compass.
        ''' </summary>
        Public Property Compass As CompassEnum
        Public Property Orientation As LegendOrientationEnum
    End Class

    Public Class PlotArea
        Public Property Location As Point
        Public Property Size As Size
    End Class

    Public Class ChartArea
        Inherits ChartPart

        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
        ''' <summary>
        ''' These margins are not read when the chart is laid out.
        ''' </summary>
        Public ReadOnly Property Margins As New Margins()
        Public ReadOnly Property PlotArea As New PlotArea()
        ''' <summary>
        ''' Inverted is not read: bars always stand vertically, where the library swaps the axes
        ''' when it is set.
        ''' </summary>
        Public Property Inverted As Boolean
    End Class

    Public Class ChartDataArray
        Friend Values As Double() = {}

        Public Sub CopyDataIn(ByVal data As Double())
            Values = CType(data.Clone(), Double())
        End Sub
    End Class

    Public Class FillStyle
        Public Property Color1 As Color
    End Class

    Public Class ChartDataSeries
        Public Property Label As String = ""
        Public ReadOnly Property FillStyle As New FillStyle()
        Public ReadOnly Property X As New ChartDataArray()
        Public ReadOnly Property Y As New ChartDataArray()
    End Class

    Public Class ChartDataSeriesCollection
        Inherits Collection(Of ChartDataSeries)

        Public Function AddNewSeries() As ChartDataSeries
            Dim series As New ChartDataSeries()
            Add(series)
            Return series
        End Function
    End Class

    Public Class ChartData
        Public ReadOnly Property SeriesList As New ChartDataSeriesCollection()
    End Class

    Public Class Bar
        Public Property ClusterWidth As Integer = 50
    End Class

    Public Class ChartGroup
        Public ReadOnly Property ChartData As New ChartData()
        Public Property ChartType As Chart2DTypeEnum
        Public Property Stacked As Boolean
        Public ReadOnly Property Bar As New Bar()
    End Class

    Public Class ChartGroups
        ''' <summary>
        ''' This stub holds only one group, so index 1 fails, where the library's chart has two
        ''' groups.
        ''' </summary>
        Private ReadOnly _groups() As ChartGroup = {New ChartGroup()}

        Default Public ReadOnly Property Item(ByVal index As Integer) As ChartGroup
            Get
                Return _groups(index)
            End Get
        End Property
    End Class

    Public Class C1Chart
        Inherits Control

        Public ReadOnly Property ChartArea As New ChartArea()
        Public ReadOnly Property Legend As New Legend()
        Public ReadOnly Property Header As New Title()
        Public ReadOnly Property ChartGroups As New ChartGroups()
        Public Shadows ReadOnly Property Style As New Style()

        ''' <summary>
        ''' Lays the chart out at this size and returns a picture of it.
        ''' </summary>
        Public Function GetImage(ByVal size As Size) As Image
            Dim image As New Bitmap(size.Width, size.Height)
            Using g As Graphics = Graphics.FromImage(image)
                Arrange(g, size)
                Draw(g)
                OnPaint(New PaintEventArgs(g, New Rectangle(Point.Empty, size)))
            End Using
            Return image
        End Function

        Private ReadOnly Property Series As ChartDataSeriesCollection
            Get
                Return ChartGroups(0).ChartData.SeriesList
            End Get
        End Property

        Private Shared Function Measure(ByVal g As Graphics, ByVal text As String, ByVal font As Font) As Size
            Return Size.Ceiling(g.MeasureString(text, font))
        End Function

        Private Sub Arrange(ByVal g As Graphics, ByVal size As Size)
            Header.SizeTo(If(Header.Visible, Measure(g, Header.Text, Header.Style.Font), Size.Empty))
            Header.PlaceAt(New Point((size.Width - Header.Size.Width) \ 2, 0))
            Dim legendWidth As Integer = 0
            Dim lineHeight As Integer = Measure(g, "X", Legend.Style.Font).Height
            For Each s As ChartDataSeries In Series
                legendWidth += lineHeight + 4 + Measure(g, s.Label, Legend.Style.Font).Width + 8
            Next
            Legend.SizeTo(If(Legend.Visible, New Size(legendWidth, lineHeight), Size.Empty))
            Legend.PlaceAt(New Point((size.Width - legendWidth) \ 2, Header.Location.Y + Header.Size.Height))
            Dim top As Integer = Math.Max(Header.Location.Y + Header.Size.Height, Legend.Location.Y + Legend.Size.Height)
            ChartArea.PlaceAt(New Point(0, top))
            ChartArea.SizeTo(New Size(size.Width - ChartArea.Location.X, size.Height - ChartArea.Location.Y))

            ' The plot is the chart area less the Y annotations on the left and the X labels below.
            Dim y As Axis = ChartArea.AxisY, x As Axis = ChartArea.AxisX
            Dim annoWidth As Integer = 0, annoHeight As Integer = Measure(g, "0", y.Font).Height
            For Each anno As KeyValuePair(Of Double, String) In y.Annotations()
                annoWidth = Math.Max(annoWidth, Measure(g, anno.Value, y.Font).Width)
            Next
            Dim labelHeight As Integer = 0
            For Each label As ValueLabel In x.ValueLabels
                labelHeight = Math.Max(labelHeight, Measure(g, label.Text, x.Font).Height)
            Next
            Dim area As New Rectangle(ChartArea.Location, ChartArea.Size)
            ChartArea.PlotArea.Location = New Point(area.X + annoWidth + 4, area.Y + annoHeight \ 2)
            ChartArea.PlotArea.Size = New Size(Math.Max(1, area.Right - 4 - ChartArea.PlotArea.Location.X), Math.Max(1, area.Bottom - labelHeight - 2 - ChartArea.PlotArea.Location.Y))
            Dim plot As New Rectangle(ChartArea.PlotArea.Location, ChartArea.PlotArea.Size)
            For Each label As ValueLabel In x.ValueLabels
                If label.NumericValue < x.Min OrElse label.NumericValue > x.Max Then
                    label.Rectangle = Rectangle.Empty
                Else
                    Dim textSize As Size = Measure(g, label.Text, x.Font)
                    label.Rectangle = New Rectangle(CInt(ToX(label.NumericValue, plot) - textSize.Width / 2), plot.Bottom + 2, textSize.Width, textSize.Height)
                End If
            Next
        End Sub

        Private Function ToX(ByVal value As Double, ByVal plot As Rectangle) As Double
            Dim x As Axis = ChartArea.AxisX
            Return plot.X + (value - x.Min) / If(x.Max > x.Min, x.Max - x.Min, 1) * plot.Width
        End Function

        Private Function ToY(ByVal value As Double, ByVal plot As Rectangle) As Double
            Dim y As Axis = ChartArea.AxisY
            value = Math.Max(y.Min, Math.Min(y.Max, value))
            Return plot.Bottom - (value - y.Min) / If(y.Max > y.Min, y.Max - y.Min, 1) * plot.Height
        End Function

        Private Sub Draw(ByVal g As Graphics)
            g.Clear(BackColor)
            Dim plot As New Rectangle(ChartArea.PlotArea.Location, ChartArea.PlotArea.Size)
            Dim centre As New StringFormat() With {.Alignment = StringAlignment.Center}
            If Header.Visible Then g.DrawString(Header.Text, Header.Style.Font, Brushes.Black, New Rectangle(Header.Location, Header.Size), centre)
            If Legend.Visible Then
                Dim left As Integer = Legend.Location.X
                For Each s As ChartDataSeries In Series
                    Using brush As New SolidBrush(s.FillStyle.Color1)
                        g.FillRectangle(brush, left, Legend.Location.Y + 2, Legend.Size.Height - 4, Legend.Size.Height - 4)
                    End Using
                    left += Legend.Size.Height
                    g.DrawString(s.Label, Legend.Style.Font, Brushes.Black, left, Legend.Location.Y)
                    left += 4 + Measure(g, s.Label, Legend.Style.Font).Width + 8
                Next
            End If

            ' The Y grid and annotations, and a line for each Y value label with GridLine set.
            Dim y As Axis = ChartArea.AxisY, x As Axis = ChartArea.AxisX
            Using grid As New Pen(y.GridMajor.Color), text As New SolidBrush(y.ForeColor)
                For Each anno As KeyValuePair(Of Double, String) In y.Annotations()
                    Dim top As Single = CSng(ToY(anno.Key, plot))
                    If y.GridMajor.Visible Then g.DrawLine(grid, plot.Left, top, plot.Right, top)
                    Dim textSize As SizeF = g.MeasureString(anno.Value, y.Font)
                    g.DrawString(anno.Value, y.Font, text, plot.Left - 2 - textSize.Width, top - textSize.Height / 2)
                Next
            End Using
            For Each label As ValueLabel In y.ValueLabels
                If label.GridLine Then g.DrawLine(Pens.Black, plot.Left, CSng(ToY(label.NumericValue, plot)), plot.Right, CSng(ToY(label.NumericValue, plot)))
            Next
            g.DrawRectangle(Pens.Black, plot)

            ' The bars: side by side within the cluster width of a category's cell, or stacked.
            Dim cluster As Double = plot.Width / If(x.Max > x.Min, x.Max - x.Min, 1) * ChartGroups(0).Bar.ClusterWidth / 100
            Dim stacked As Boolean = ChartGroups(0).Stacked
            Dim barWidth As Double = If(stacked OrElse Series.Count = 0, cluster, cluster / Series.Count)
            Dim above As New Dictionary(Of Double, Double), below As New Dictionary(Of Double, Double)
            For s As Integer = 0 To Series.Count - 1
                Dim data As ChartDataSeries = Series(s)
                Using brush As New SolidBrush(data.FillStyle.Color1)
                    For k As Integer = 0 To Math.Min(data.X.Values.Length, data.Y.Values.Length) - 1
                        Dim category As Double = data.X.Values(k), value As Double = data.Y.Values(k)
                        Dim baseline As Double = 0
                        Dim left As Double = ToX(category, plot) - cluster / 2
                        If stacked Then
                            Dim sums As Dictionary(Of Double, Double) = If(value >= 0, above, below)
                            sums.TryGetValue(category, baseline)
                            sums(category) = baseline + value
                        Else
                            left += s * barWidth
                        End If
                        Dim y1 As Double = ToY(baseline, plot), y2 As Double = ToY(baseline + value, plot)
                        g.FillRectangle(brush, CSng(left), CSng(Math.Min(y1, y2)), CSng(barWidth), CSng(Math.Abs(y2 - y1)))
                    Next
                End Using
            Next

            For Each label As ValueLabel In x.ValueLabels
                If Not label.Rectangle.IsEmpty Then
                    Using brush As New SolidBrush(label.Color)
                        g.DrawString(label.Text, x.Font, brush, label.Rectangle, centre)
                    End Using
                End If
            Next
        End Sub
    End Class

End Namespace
