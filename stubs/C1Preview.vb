' Stand-in for the print-document library C1.C1Preview, which is not to be had here. It holds
' the object model that the reports set and measures what they read back (CalcSize, and the
' pages that Generate lays the body out on). It draws, prints and exports nothing.
Imports System.Collections.ObjectModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Namespace C1.C1Preview

    Public Enum UnitTypeEnum
        Inch = 1
        Twip = 2
        Twips = 2
        Point = 3
        Pixel = 4
        Document = 5
    End Enum

    Public Enum AlignHorzEnum
        Left
        Right
    End Enum

    Public Enum AlignVertEnum
        Top
        Center
        Bottom
    End Enum

    Public Enum SplitBehaviorEnum
        SplitIfNeeded
    End Enum

    Public Enum TableSizingModeEnum
        Absolute
    End Enum

    Public Enum PageNumberingChangeModeEnum
        ResetTo
        [Set]
    End Enum

    ''' <summary>
    ''' A length in a unit. The default value is empty: not set, and 0 in any unit.
    ''' </summary>
    Public Structure Unit
        Public Shared ReadOnly Empty As Unit
        Public Shared ReadOnly Auto As Unit

        Private ReadOnly _value As Double
        Private ReadOnly _units As UnitTypeEnum

        Public Sub New(ByVal value As Double, ByVal units As UnitTypeEnum)
            _value = value
            _units = units
        End Sub

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return _units = 0
            End Get
        End Property

        Public Function ConvertUnit(ByVal units As UnitTypeEnum) As Double
            If IsEmpty Then Return 0
            Return _value / PerInch(_units) * PerInch(units)
        End Function

        Private Shared Function PerInch(ByVal units As UnitTypeEnum) As Double
            Select Case units
                Case UnitTypeEnum.Inch
                    Return 1
                Case UnitTypeEnum.Twip
                    Return 1440
                Case UnitTypeEnum.Point
                    Return 72
                Case UnitTypeEnum.Pixel
                    Return 96
                Case Else
                    Return 300
            End Select
        End Function
    End Structure

    Public Structure SizeD
        Public Property Width As Double
        Public Property Height As Double
    End Structure

    Public Class LineDef
        Public ReadOnly Property Width As String
        Public ReadOnly Property Color As Color
        Public ReadOnly Property DashStyle As DashStyle

        Public Sub New(ByVal width As String, ByVal color As Color, Optional ByVal dashStyle As DashStyle = DashStyle.Solid)
            Me.Width = width
            Me.Color = color
            Me.DashStyle = dashStyle
        End Sub
    End Class

    ''' <summary>
    ''' The lines of a table or object: All sets every side at once.
    ''' </summary>
    Public Class Lines
        Public Property Top As LineDef
        Public Property Bottom As LineDef
        Public Property Left As LineDef
        Public Property Right As LineDef
        Public Property Horz As LineDef
        Public Property Vert As LineDef

        Public WriteOnly Property All As LineDef
            Set(ByVal value As LineDef)
                Top = value
                Bottom = value
                Left = value
                Right = value
                Horz = value
                Vert = value
            End Set
        End Property

        Friend Function Copy() As Lines
            Return CType(MemberwiseClone(), Lines)
        End Function
    End Class

    Public Class Spacing
        Public Property Top As Unit
        Public Property Bottom As Unit
        Public Property Left As Unit
        Public Property Right As Unit

        Friend Function Copy() As Spacing
            Return CType(MemberwiseClone(), Spacing)
        End Function
    End Class

    Public Class Style
        Public Property Font As Font
        Public Property TextColor As Color
        Public Property BackColor As Color
        Public Property WordWrap As Boolean = True
        Public Property TextAlignHorz As AlignHorzEnum
        Public Property TextAlignVert As AlignVertEnum
        Public ReadOnly Property GridLines As New Lines()
        Public ReadOnly Property Borders As New Lines()
        Public ReadOnly Property Padding As New Spacing()

        Public Property FontBold As Boolean
            Get
                Return Font IsNot Nothing AndAlso Font.Bold
            End Get
            Set(ByVal value As Boolean)
                If Font IsNot Nothing Then Font = New Font(Font, If(value, Font.Style Or FontStyle.Bold, Font.Style And Not FontStyle.Bold))
            End Set
        End Property

        Friend Function Copy() As Style
            Dim c As Style = CType(MemberwiseClone(), Style)
            c._GridLines = _GridLines.Copy()
            c._Borders = _Borders.Copy()
            c._Padding = _Padding.Copy()
            Return c
        End Function
    End Class

    Public Class RenderFragment
        Public ReadOnly Property PageIndex As Integer

        Friend Sub New(ByVal pageIndex As Integer)
            Me.PageIndex = pageIndex
        End Sub
    End Class

    Public Class PageNumberingChange
        ''' <summary>
        ''' Both arguments are dropped in this stub, where the library keeps them to restart or set
        ''' the page numbers from this object on.
        ''' </summary>
        Public Sub New(ByVal mode As PageNumberingChangeModeEnum, ByVal value As Integer)
        End Sub
    End Class

    Public MustInherit Class RenderObject
        Public ReadOnly Property Style As New Style()
        Public Property X As Unit
        Public Property Y As Unit
        Public Property Width As Unit
        Public Property Height As Unit
        Public Property ZOrder As Integer
        ''' <summary>The page this object starts on, once Generate has run.</summary>
        Public Property FirstFragment As RenderFragment
        ''' <summary>The page this object ends on, once Generate has run.</summary>
        Public Property LastFragment As RenderFragment
        ''' <summary>The table, area or document that holds this object.</summary>
        Friend Property Parent As Object

        ''' <summary>
        ''' The object's size in inches, laid out in the width given.
        ''' </summary>
        Public Function CalcSize(ByVal width As Unit, ByVal height As Unit) As SizeD
            Dim o As Object = Parent
            Dim font As Font = Nothing
            Do While font Is Nothing AndAlso TypeOf o Is RenderObject
                font = DirectCast(o, RenderObject).Style.Font
                o = DirectCast(o, RenderObject).Parent
            Loop
            If font Is Nothing AndAlso TypeOf o Is C1PrintDocument Then font = DirectCast(o, C1PrintDocument).Style.Font
            Return Measure(width.ConvertUnit(UnitTypeEnum.Inch), If(font, SystemFonts.DefaultFont))
        End Function

        ''' <summary>
        ''' The size in inches at a width in inches, with the font that the object inherits. A set
        ''' Height wins.
        ''' </summary>
        Friend Function Measure(ByVal width As Double, ByVal font As Font) As SizeD
            Dim size As SizeD = MeasureContent(width, font)
            If Not Height.IsEmpty Then size.Height = Height.ConvertUnit(UnitTypeEnum.Inch)
            Return size
        End Function

        Friend Overridable Function MeasureContent(ByVal width As Double, ByVal font As Font) As SizeD
            Return New SizeD With {.Width = If(Me.Width.IsEmpty, width, Me.Width.ConvertUnit(UnitTypeEnum.Inch))}
        End Function

        ''' <summary>
        ''' The heights in inches of the pieces that Generate may put on different pages.
        ''' </summary>
        Friend Overridable Function Pieces(ByVal width As Double, ByVal font As Font) As List(Of Double)
            Return New List(Of Double) From {Measure(width, font).Height}
        End Function

        Friend Overridable Function Clone() As RenderObject
            Dim c As RenderObject = CType(MemberwiseClone(), RenderObject)
            c._Style = _Style.Copy()
            c.Parent = Nothing
            Return c
        End Function
    End Class

    ''' <summary>
    ''' The objects an area holds: adding one makes the area its parent.
    ''' </summary>
    Public Class RenderObjectCollection
        Inherits Collection(Of RenderObject)

        Private ReadOnly _owner As RenderObject

        Friend Sub New(ByVal owner As RenderObject)
            _owner = owner
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As RenderObject)
            MyBase.InsertItem(index, item)
            item.Parent = _owner
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class RenderArea
        Inherits RenderObject

        Public ReadOnly Property Children As RenderObjectCollection

        Public Sub New()
            _Children = New RenderObjectCollection(Me)
        End Sub

        Friend Overrides Function Clone() As RenderObject
            Dim c As RenderArea = CType(MyBase.Clone(), RenderArea)
            c._Children = New RenderObjectCollection(c)
            For Each child As RenderObject In _Children
                c._Children.Add(child.Clone())
            Next
            Return c
        End Function
    End Class

    Public Class RenderText
        Inherits RenderObject

        Public Property Text As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String)
            Me.Text = text
        End Sub

        ''' <summary>
        ''' The lines of the text at its font's line height.
        ''' </summary>
        Friend Overrides Function MeasureContent(ByVal width As Double, ByVal font As Font) As SizeD
            ' The height counts only the lines split at line feeds. The text is never wrapped to
            ' the width here, where the library wraps it when WordWrap is on.
            Return New SizeD With {.Width = width, .Height = Text.Split(ChrW(10)).Length * If(Style.Font, font).GetHeight(96) / 96}
        End Function
    End Class

    Public Class RenderImage
        Inherits RenderObject

        Public Property Image As Image

        Public Sub New()
        End Sub

        Public Sub New(ByVal image As Image)
            Me.Image = image
        End Sub

        ''' <summary>
        ''' The image at its resolution, scaled down to the width available.
        ''' </summary>
        Friend Overrides Function MeasureContent(ByVal width As Double, ByVal font As Font) As SizeD
            If Image Is Nothing Then Return New SizeD()
            ' A bitmap made in memory may hold no resolution: it is then the screen's, 96 dpi.
            Dim w As Double = Image.Width / If(Image.HorizontalResolution > 0, Image.HorizontalResolution, 96)
            Dim h As Double = Image.Height / If(Image.VerticalResolution > 0, Image.VerticalResolution, 96)
            If w > width AndAlso width > 0 Then
                h *= width / w
                w = width
            End If
            Return New SizeD With {.Width = w, .Height = h}
        End Function
    End Class

    Public Class RenderRectangle
        Inherits RenderObject

        Public ReadOnly Property Line As LineDef
        Public ReadOnly Property FillColor As Color

        Public Sub New(ByVal x As Unit, ByVal y As Unit, ByVal width As Unit, ByVal height As Unit, ByVal line As LineDef)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
            Me.Line = line
        End Sub

        Public Sub New(ByVal width As Unit, ByVal height As Unit, ByVal line As LineDef, ByVal fillColor As Color)
            Me.Width = width
            Me.Height = height
            Me.Line = line
            Me.FillColor = fillColor
        End Sub
    End Class

    Public Class RenderLine
        Inherits RenderObject

        Public ReadOnly Property Line As LineDef

        ''' <summary>
        ''' The end point x2, y2 is discarded here, where the library draws the line from its start
        ''' point to its end point.
        ''' </summary>
        Public Sub New(ByVal x1 As Unit, ByVal y1 As Unit, ByVal x2 As Unit, ByVal y2 As Unit, ByVal line As LineDef)
            X = x1
            Y = y1
            Me.Line = line
        End Sub
    End Class

    Public Class TableCell
        Private ReadOnly _table As RenderTable
        Private _renderObject As RenderObject

        Public ReadOnly Property Style As New Style()
        Public ReadOnly Property CellStyle As New Style()
        Public Property SpanRows As Integer = 1
        Public Property SpanCols As Integer = 1

        Friend Sub New(ByVal table As RenderTable)
            _table = table
        End Sub

        Public Property RenderObject As RenderObject
            Get
                Return _renderObject
            End Get
            Set(ByVal value As RenderObject)
                _renderObject = value
                If value IsNot Nothing Then value.Parent = _table
            End Set
        End Property

        Friend Function Copy(ByVal table As RenderTable) As TableCell
            Dim c As New TableCell(table) With {.SpanRows = SpanRows, .SpanCols = SpanCols}
            c._Style = _Style.Copy()
            c._CellStyle = _CellStyle.Copy()
            If _renderObject IsNot Nothing Then c.RenderObject = _renderObject.Clone()
            Return c
        End Function
    End Class

    ''' <summary>
    ''' A table's cells: a cell, and its row and column, come into being when first indexed.
    ''' </summary>
    Public Class TableCells
        Private ReadOnly _table As RenderTable
        Friend ReadOnly Items As New Dictionary(Of Point, TableCell)

        Friend Sub New(ByVal table As RenderTable)
            _table = table
        End Sub

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As TableCell
            Get
                _table.Rows.Use(row)
                _table.Cols.Use(col)
                Dim key As New Point(col, row)
                If Not Items.ContainsKey(key) Then Items(key) = New TableCell(_table)
                Return Items(key)
            End Get
        End Property
    End Class

    Public Class TableVector
        Public Property Size As Unit
    End Class

    ''' <summary>
    ''' A table's rows or columns; Count follows the highest index used.
    ''' </summary>
    Public Class TableVectors
        Friend ReadOnly Items As New List(Of TableVector)

        Default Public ReadOnly Property Item(ByVal index As Integer) As TableVector
            Get
                Use(index)
                Return Items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Friend Sub Use(ByVal index As Integer)
            Do While Items.Count <= index
                Items.Add(New TableVector())
            Loop
        End Sub
    End Class

    Public Class TableGroup
        ''' <summary>
        ''' The PageHeader flag is stored but never read by Generate, so header rows are not
        ''' repeated on later pages, where the library repeats them.
        ''' </summary>
        Public Property PageHeader As Boolean
        Public Property PageFooter As Boolean
        Public ReadOnly Property Style As New Style()

        Friend Function Copy() As TableGroup
            Dim c As TableGroup = CType(MemberwiseClone(), TableGroup)
            c._Style = _Style.Copy()
            Return c
        End Function
    End Class

    ''' <summary>
    ''' A table's groups of rows or columns, by their first index and count.
    ''' </summary>
    Public Class TableGroups
        Friend ReadOnly Items As New Dictionary(Of Point, TableGroup)

        Default Public ReadOnly Property Item(ByVal start As Integer, ByVal count As Integer) As TableGroup
            Get
                Dim key As New Point(start, count)
                If Not Items.ContainsKey(key) Then Items(key) = New TableGroup()
                Return Items(key)
            End Get
        End Property
    End Class

    Public Class RenderTable
        Inherits RenderObject

        Public ReadOnly Property Cells As TableCells
        Public ReadOnly Property Rows As New TableVectors()
        Public ReadOnly Property Cols As New TableVectors()
        Public ReadOnly Property RowGroups As New TableGroups()
        Public ReadOnly Property ColGroups As New TableGroups()
        ''' <summary>The style that every cell takes where its own CellStyle sets nothing.</summary>
        Public ReadOnly Property CellStyle As New Style()
        Public Property SplitHorzBehavior As SplitBehaviorEnum
        Public Property ColumnSizingMode As TableSizingModeEnum
        Public Property PageNumberingChange As PageNumberingChange

        Public Sub New()
            _Cells = New TableCells(Me)
        End Sub

        ''' <summary>
        ''' Columns with a Size keep it; the others share the rest of the width equally.
        ''' </summary>
        Private Function ColumnWidths(ByVal width As Double) As Double()
            Dim widths(Cols.Count - 1) As Double
            Dim fixedWidth As Double = 0
            Dim freeCount As Integer = 0
            For Each col As TableVector In Cols.Items
                If col.Size.IsEmpty Then freeCount += 1 Else fixedWidth += col.Size.ConvertUnit(UnitTypeEnum.Inch)
            Next
            For i As Integer = 0 To Cols.Count - 1
                widths(i) = If(Cols(i).Size.IsEmpty, Math.Max(0, width - fixedWidth) / freeCount, Cols(i).Size.ConvertUnit(UnitTypeEnum.Inch))
            Next
            Return widths
        End Function

        Private Function Pad(ByVal cell As TableCell, ByVal side As Func(Of Spacing, Unit)) As Double
            Dim own As Unit = side(cell.CellStyle.Padding)
            Return If(own.IsEmpty, side(CellStyle.Padding), own).ConvertUnit(UnitTypeEnum.Inch)
        End Function

        ''' <summary>
        ''' Each row is its Size where set, else its tallest cell with the cell padding; a cell that
        ''' spans rows adds nothing.
        ''' </summary>
        Friend Overrides Function Pieces(ByVal width As Double, ByVal font As Font) As List(Of Double)
            Dim widths() As Double = ColumnWidths(width)
            Dim heights(Rows.Count - 1) As Double
            For Each entry As KeyValuePair(Of Point, TableCell) In Cells.Items
                Dim cell As TableCell = entry.Value
                ' A cell that spans rows adds no height in this stub, where the library makes the
                ' rows it covers tall enough for it.
                If cell.SpanRows <= 1 Then
                    Dim cellWidth As Double = 0
                    For i As Integer = entry.Key.X To Math.Min(entry.Key.X + cell.SpanCols, Cols.Count) - 1
                        cellWidth += widths(i)
                    Next
                    cellWidth -= Pad(cell, Function(p) p.Left) + Pad(cell, Function(p) p.Right)
                    Dim h As Double = Pad(cell, Function(p) p.Top) + Pad(cell, Function(p) p.Bottom)
                    If cell.RenderObject IsNot Nothing Then h += cell.RenderObject.Measure(cellWidth, If(Style.Font, font)).Height
                    heights(entry.Key.Y) = Math.Max(heights(entry.Key.Y), h)
                End If
            Next
            Dim result As New List(Of Double)
            For r As Integer = 0 To Rows.Count - 1
                result.Add(If(Rows(r).Size.IsEmpty, heights(r), Rows(r).Size.ConvertUnit(UnitTypeEnum.Inch)))
            Next
            If result.Count = 0 Then result.Add(0)
            result(0) += Style.Padding.Top.ConvertUnit(UnitTypeEnum.Inch)
            result(result.Count - 1) += Style.Padding.Bottom.ConvertUnit(UnitTypeEnum.Inch)
            Return result
        End Function

        Friend Overrides Function MeasureContent(ByVal width As Double, ByVal font As Font) As SizeD
            Return New SizeD With {.Width = ColumnWidths(width).Sum(), .Height = Pieces(width, font).Sum()}
        End Function

        Friend Overrides Function Clone() As RenderObject
            Dim c As RenderTable = CType(MyBase.Clone(), RenderTable)
            c._Cells = New TableCells(c)
            For Each entry As KeyValuePair(Of Point, TableCell) In _Cells.Items
                c._Cells.Items(entry.Key) = entry.Value.Copy(c)
            Next
            c._Rows = New TableVectors()
            c._Cols = New TableVectors()
            c._Rows.Items.AddRange(From v In _Rows.Items Select New TableVector With {.Size = v.Size})
            c._Cols.Items.AddRange(From v In _Cols.Items Select New TableVector With {.Size = v.Size})
            c._RowGroups = CopyGroups(_RowGroups)
            c._ColGroups = CopyGroups(_ColGroups)
            c._CellStyle = _CellStyle.Copy()
            Return c
        End Function

        Private Shared Function CopyGroups(ByVal groups As TableGroups) As TableGroups
            Dim c As New TableGroups()
            For Each entry As KeyValuePair(Of Point, TableGroup) In groups.Items
                c.Items(entry.Key) = entry.Value.Copy()
            Next
            Return c
        End Function
    End Class

    ''' <summary>
    ''' Paper size and orientation with the four margins; 1-inch margins on Letter by default.
    ''' </summary>
    Public Class C1PageSettings
        Public Property Landscape As Boolean
        Public Property PaperKind As PaperKind = PaperKind.Letter
        Public Property TopMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property BottomMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property LeftMargin As Unit = New Unit(1, UnitTypeEnum.Inch)
        Public Property RightMargin As Unit = New Unit(1, UnitTypeEnum.Inch)

        Public ReadOnly Property Width As Unit
            Get
                Return New Unit(If(Landscape, PortraitSize().Height, PortraitSize().Width), UnitTypeEnum.Inch)
            End Get
        End Property

        Public ReadOnly Property Height As Unit
            Get
                Return New Unit(If(Landscape, PortraitSize().Width, PortraitSize().Height), UnitTypeEnum.Inch)
            End Get
        End Property

        ''' <summary>
        ''' The portrait size in inches; any paper not listed is taken as Letter.
        ''' </summary>
        Private Function PortraitSize() As SizeF
            ' Any other PaperKind measures as Letter here, where the library uses the real size of
            ' that paper.
            Select Case PaperKind
                Case PaperKind.A4
                    Return New SizeF(210 / 25.4F, 297 / 25.4F)
                Case PaperKind.A3
                    Return New SizeF(297 / 25.4F, 420 / 25.4F)
                Case PaperKind.A5
                    Return New SizeF(148 / 25.4F, 210 / 25.4F)
                Case PaperKind.Legal
                    Return New SizeF(8.5F, 14)
                Case Else
                    Return New SizeF(8.5F, 11)
            End Select
        End Function

        Friend Function Copy() As C1PageSettings
            Return CType(MemberwiseClone(), C1PageSettings)
        End Function
    End Class

    Public Class PageLayout
        Public Property PageSettings As C1PageSettings
        Public Property PageHeader As RenderObject
        Public Property PageFooter As RenderObject
        Public Property Watermark As RenderObject
        Public Property Overlay As RenderObject

        ''' <summary>
        ''' A copy whose settings, header, footer, watermark and overlay are copies too.
        ''' </summary>
        Public Function Clone() As PageLayout
            Return New PageLayout With {
                .PageSettings = PageSettings?.Copy(),
                .PageHeader = PageHeader?.Clone(),
                .PageFooter = PageFooter?.Clone(),
                .Watermark = Watermark?.Clone(),
                .Overlay = Overlay?.Clone()}
        End Function
    End Class

    Public Class PageLayouts
        Public Property [Default] As PageLayout
        Public Property FirstPage As PageLayout
    End Class

    Public Class C1PrintDocument
        Public ReadOnly Property Style As New Style()
        Public ReadOnly Property Body As RenderArea
        Public ReadOnly Property PageLayouts As PageLayouts
        ''' <summary>The document's own layout, used where PageLayouts sets none.</summary>
        Public ReadOnly Property PageLayout As PageLayout

        Public Sub New()
            Clear()
        End Sub

        Public Sub Clear()
            _Body = New RenderArea() With {.Parent = Me}
            _PageLayouts = New PageLayouts()
            _PageLayout = New PageLayout() With {.PageSettings = New C1PageSettings()}
        End Sub

        ''' <summary>
        ''' Lays the body's objects out one below the other on pages, and sets each object's
        ''' FirstFragment and LastFragment to the 0-based pages it starts and ends on.
        ''' </summary>
        Public Sub Generate()
            ' Only the page indexes of the body's objects are worked out here; the library's
            ' Generate also renders the pages, which are then used for preview, printing and
            ' export.
            Dim page As Integer = 0
            Dim used As Double = 0
            Dim room As Double = PageRoom(page)
            For Each child As RenderObject In Body.Children
                Dim first As Integer = -1
                For Each piece As Double In child.Pieces(PageWidth(page), If(Style.Font, SystemFonts.DefaultFont))
                    ' What does not fit moves to the next page, unless the page is still empty.
                    If used > 0 AndAlso used + piece > room Then
                        page += 1
                        used = 0
                        room = PageRoom(page)
                    End If
                    If first < 0 Then first = page
                    used += piece
                Next
                child.FirstFragment = New RenderFragment(first)
                child.LastFragment = New RenderFragment(page)
            Next
        End Sub

        ''' <summary>
        ''' Page 1 takes FirstPage, later pages Default; where one is not set the other serves, and
        ''' where neither is, the document's own PageLayout.
        ''' </summary>
        Private Function LayoutOf(ByVal page As Integer) As PageLayout
            If page = 0 Then Return If(If(PageLayouts.FirstPage, PageLayouts.Default), PageLayout)
            Return If(If(PageLayouts.Default, PageLayouts.FirstPage), PageLayout)
        End Function

        Private Function PageWidth(ByVal page As Integer) As Double
            Dim ps As C1PageSettings = LayoutOf(page).PageSettings
            Return ps.Width.ConvertUnit(UnitTypeEnum.Inch) - ps.LeftMargin.ConvertUnit(UnitTypeEnum.Inch) - ps.RightMargin.ConvertUnit(UnitTypeEnum.Inch)
        End Function

        ''' <summary>
        ''' The page's height less its margins, page header and page footer, in inches.
        ''' </summary>
        Private Function PageRoom(ByVal page As Integer) As Double
            Dim layout As PageLayout = LayoutOf(page)
            Dim ps As C1PageSettings = layout.PageSettings
            Dim room As Double = ps.Height.ConvertUnit(UnitTypeEnum.Inch) - ps.TopMargin.ConvertUnit(UnitTypeEnum.Inch) - ps.BottomMargin.ConvertUnit(UnitTypeEnum.Inch)
            For Each part As RenderObject In {layout.PageHeader, layout.PageFooter}
                If part IsNot Nothing Then room -= part.Measure(PageWidth(page), If(Style.Font, SystemFonts.DefaultFont)).Height
            Next
            Return room
        End Function
    End Class

End Namespace
