' Stand-in for the grid C1.Win.C1FlexGrid.Classic, which is not to be had here: a plain table of
' texts that the program fills and the reports read.
Namespace C1.Win.C1FlexGrid.Classic

    Public Enum CellPropertySettings
        flexcpText
    End Enum

    Public Class C1FlexGridClassic
        Private _text(-1, -1) As String

        ''' <summary>Growing or shrinking keeps the cells that stay.</summary>
        Public Property Rows As Integer
            Get
                Return _text.GetLength(0)
            End Get
            Set(ByVal value As Integer)
                Resize(value, Cols)
            End Set
        End Property

        Public Property Cols As Integer
            Get
                Return _text.GetLength(1)
            End Get
            Set(ByVal value As Integer)
                Resize(Rows, value)
            End Set
        End Property

        Public Property TextMatrix(ByVal row As Integer, ByVal col As Integer) As String
            Get
                Return If(_text(row, col), "")
            End Get
            Set(ByVal value As String)
                _text(row, col) = value
            End Set
        End Property

        ''' <summary>The cell's numeric value; 0 when its text is not a number.</summary>
        Public ReadOnly Property ValueMatrix(ByVal row As Integer, ByVal col As Integer) As Double
            Get
                Dim value As Double
                Double.TryParse(TextMatrix(row, col), value)
                Return value
            End Get
        End Property

        Public ReadOnly Property Cell(ByVal setting As CellPropertySettings, ByVal row As Integer, ByVal col As Integer) As Object
            Get
                Return TextMatrix(row, col)
            End Get
        End Property

        Private Sub Resize(ByVal rows As Integer, ByVal cols As Integer)
            Dim text(rows - 1, cols - 1) As String
            For r As Integer = 0 To Math.Min(rows, Me.Rows) - 1
                For c As Integer = 0 To Math.Min(cols, Me.Cols) - 1
                    text(r, c) = _text(r, c)
                Next
            Next
            _text = text
        End Sub
    End Class

End Namespace
