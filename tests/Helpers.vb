Imports System.Reflection
Imports BrisaLinCommon
Imports C1.C1Preview
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid.Classic
Imports CalroMex
Imports Xunit

' Windows Forms under Mono wants one thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Helpers

    ''' <summary>The application title that Report.New loads the report settings under.</summary>
    Friend Const ProgramTitle As String = "Red Sky"

    ''' <summary>
    ''' Runs the action, closing each message box that it opens; returns how many were closed.
    ''' </summary>
    Friend Function ClosingMessageBoxes(ByVal action As Action) As Integer
        Dim closed As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If closed.Add(f) Then f.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return closed.Count
    End Function

    ''' <summary>Makes a report, closing the message box its constructor shows.</summary>
    Friend Function Make(Of T As Report)(ByVal factory As Func(Of T)) As T
        Dim report As T = Nothing
        ClosingMessageBoxes(Sub() report = factory())
        Return report
    End Function

    ''' <summary>
    ''' Stores a report setting for the action, then puts back what was there.
    ''' </summary>
    Friend Sub WithSetting(ByVal key As String, ByVal value As String, ByVal action As Action)
        Dim before As String = GetSetting(ProgramTitle, "Reports", key, vbNullChar)
        SaveSetting(ProgramTitle, "Reports", key, value)
        Try
            action()
        Finally
            If before = vbNullChar Then DeleteSetting(ProgramTitle, "Reports", key) Else SaveSetting(ProgramTitle, "Reports", key, before)
        End Try
    End Sub

    ''' <summary>
    ''' A grid as the program fills it, one "bold|flags|order|description|figure;figure" a row.
    ''' </summary>
    Friend Function GridOf(ByVal ParamArray rows() As String) As C1FlexGridClassic
        Dim grid As New C1FlexGridClassic With {.Rows = rows.Length, .Cols = 19}
        For r As Integer = 0 To rows.Length - 1
            Dim parts() As String = rows(r).Split("|"c)
            Dim figures() As String = parts(4).Split(";"c)
            grid.Cols = Math.Max(grid.Cols, 19 + figures.Length)
            grid.TextMatrix(r, 0) = parts(0)
            grid.TextMatrix(r, 2) = parts(1)
            grid.TextMatrix(r, 7) = parts(2)
            grid.TextMatrix(r, 18) = parts(3)
            For i As Integer = 0 To figures.Length - 1
                grid.TextMatrix(r, 19 + i) = figures(i)
            Next
        Next
        Return grid
    End Function

    ''' <summary>A grid with one series row for each chart order number given.</summary>
    Friend Function ChartGrid(ByVal ParamArray orders() As Integer) As C1FlexGridClassic
        Return GridOf({"||-1|Description|2024;2025;Top 25%;District"}.Concat(
                      From o In orders Select $"||{o}|Series {o}|{o Mod 7 + 3};{o Mod 5 + 4};12.5 %;8").ToArray())
    End Function

    Friend ReadOnly DairyOrders() As Integer = {1, 11, 21, 22, 31, 41, 51, 61, 71, 72, 73, 81, 91, 92, 101, 102, 103}
    Friend ReadOnly BeefOrders() As Integer = {1, 11, 21, 22, 31, 41, 51, 60, 120, 130, 140, 141}

    Friend Function C1ChartOf(ByVal chart As Chart) As C1Chart
        Return CType(GetType(Chart).GetProperty("C1Chart1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(chart), C1Chart)
    End Function

    ''' <summary>
    ''' Runs MakeDoc and returns it with the titles of the charts drawn, in order.
    ''' </summary>
    Friend Function MakeCharts(ByVal report As ReportCharts, ByVal doc As C1PrintDocument, ByRef titles As List(Of String)) As String
        Dim chart As Chart = CType(GetType(ReportCharts).GetField("_chart", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(report), Chart)
        Dim c1 As C1Chart = C1ChartOf(chart)
        Dim drawn As New List(Of String)
        Dim handler As PaintEventHandler = Sub(sender, e)
                                               Dim title As String = c1.Header.Text.Replace(Environment.NewLine, " ")
                                               If drawn.Count = 0 OrElse drawn.Last() <> title Then drawn.Add(title)
                                           End Sub
        AddHandler c1.Paint, handler
        Try
            Return report.MakeDoc(doc)
        Finally
            RemoveHandler c1.Paint, handler
            titles = drawn
        End Try
    End Function

    ''' <summary>The number of chart images in a body table.</summary>
    Friend Function ImageCount(ByVal obj As RenderObject) As Integer
        Dim table As RenderTable = CType(obj, RenderTable)
        Return (From r In Enumerable.Range(0, table.Rows.Count), c In Enumerable.Range(0, table.Cols.Count)
                Where TypeOf table.Cells(r, c).RenderObject Is RenderImage).Count()
    End Function

    Friend Function Text(ByVal table As RenderObject, ByVal row As Integer, ByVal col As Integer) As String
        Return CType(CType(table, RenderTable).Cells(row, col).RenderObject, RenderText).Text
    End Function

End Module

''' <summary>
''' The grid report with the two logos set after construction, as when the logo check passed.
''' </summary>
Friend Class PrintableGrid
    Inherits ReportGrid

    Friend ReadOnly ProgramLogo As New Bitmap(16, 16)
    Friend ReadOnly CompanyLogo As New Bitmap(100, 50)

    Friend Sub New()
        MyBase.New(New ClsGlobal())
        PicRedSky = ProgramLogo
        PicCoLogo = CompanyLogo
    End Sub
End Class

''' <summary>
''' The chart report with the two logos set after construction, as when the logo check passed.
''' </summary>
Friend Class PrintableCharts
    Inherits ReportCharts

    Friend Sub New()
        MyBase.New(New ClsGlobal())
        PicRedSky = New Bitmap(16, 16)
        PicCoLogo = New Bitmap(100, 50)
    End Sub
End Class
