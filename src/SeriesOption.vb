' Holds a text label paired with a color as a value type, so copies made on assignment are
' independent.
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports System.Drawing

Public Structure SeriesOption
    Public Property Label As String
    Public Property Color As Color
End Structure
