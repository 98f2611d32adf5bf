Imports System.IO
Imports BrisaLinCommon
Imports CalroMex
Imports Xunit

Public Class SettingsTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test stores and reads settings under its
    ''' own fresh application name and starts with nothing stored.
    ''' </summary>
    Private ReadOnly _title As String = "CalroMex tests " & Guid.NewGuid().ToString("N")

    <Fact>
    Public Sub EveryDefaultWhenNothingIsStored()
        Dim f As New ClsFormat()
        f.GetReportsettings(_title)
        ' Colours are OLE values: 16777215 is white and 13158600 is RGB(200, 200, 200). Margins
        ' and widths are in twips.
        Assert.Equal({576, 0, 677, 677, 576, 40, 3, 16777215, 0, 2, 0, 0, 0, 14, 0, 8, 0, 8, 13158600, 0, 9, 2, 1, 28, 4333, 2000, 0, -1},
                     {f.RPMarginTop, f.RPMarginHeader, f.RPMarginLeft, f.RPMarginRight, f.RPMarginBottom, f.RPMarginFooter, f.RPPageBorder,
                      f.RPBackColor, f.RPLineColour, f.RPLineWidth, f.RPTableLineWidth, f.RPTableBorder, f.RPHdrColor, f.RPHdrFontSize,
                      f.RPMainColor, f.RPMainFontSize, f.RPFtrColor, f.RPFtrFontSize, f.RPHilightColor, f.RPOrientation, f.RPPageSize,
                      f.RPFtrAlignment, f.RPCashFlowMonth, f.RPCashFlowDay, f.RPDescWidth, f.RPDataWidth, f.RPRowHeight, f.RPNumCols})
        Assert.Equal({"Verdana", "Arial", "Verdana"}, {f.RPHdrFontName, f.RPMainFontName, f.RPFtrFontName})
        Assert.Equal({True, False, False, False, False, False, False, True, True, True, False},
                     {f.RPHdrFontBold, f.RPHdrFontItalic, f.RPMainFontBold, f.RPMainFontItalic, f.RPFtrFontBold, f.RPFtrFontItalic,
                      f.RPSideHide, f.RPShowMargins, f.AlignTopBottom, f.AlignDataColumnsRight, f.RPShowRowNumbers})
    End Sub

    <Fact>
    Public Sub AStoredValueThatIsNotANumberStopsTheLoad()
        ' SaveSetting writes into the Visual Basic program-settings area under this test's unique
        ' application name.
        SaveSetting(_title, "Reports", "MarginLeft", "abc")
        Try
            Dim f As New ClsFormat With {.RPMarginRight = 5}
            Assert.Throws(Of InvalidCastException)(Sub() f.GetReportsettings(_title))
            ' MarginTop has already been loaded with its default before MarginLeft fails, and
            ' MarginRight keeps 5 because the load stops before reaching it.
            Assert.Equal({576, 5}, {f.RPMarginTop, f.RPMarginRight})
        Finally
            ' DeleteSetting with only the application name removes every setting stored under it.
            DeleteSetting(_title)
        End Try
    End Sub

    <Fact>
    Public Sub ALogoPathSavedIsReadBackByANewClsGlobal()
        ' The current path is saved so the Finally block can put the shared stored setting back.
        Dim before As String = New ClsGlobal().Settings.LogoPath
        Dim glob As New ClsGlobal()
        Try
            glob.Settings.LogoPath = "/farm/logo.bmp"
            glob.Settings.Save()
            ' A fresh ClsGlobal reads the saved path back.
            Assert.Equal("/farm/logo.bmp", New ClsGlobal().Settings.LogoPath)
        Finally
            glob.Settings.LogoPath = before
            glob.Settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub MD5OfAFileAndTheErrorLog()
        Dim path As String = System.IO.Path.GetTempFileName()
        File.WriteAllText(path, "abc")
        ' File.WriteAllText writes the UTF-8 bytes of "abc" with no byte-order mark, so the result
        ' is the standard MD5 of "abc" in lowercase hex.
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", ClsGlobal.MD5CalcFile(path))
        File.Delete(path)

        ' The GUID makes this message distinguishable from lines left in the log by earlier runs.
        Dim message As String = "Error in a test " & Guid.NewGuid().ToString()
        ClsGlobal.RecordError(message, MsgBoxStyle.Critical)
        Dim log As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "BrisaLin", "errors.log")
        ' Each logged line carries the message box style's name and ends with the message.
        Assert.Contains(File.ReadAllLines(log), Function(line) line.EndsWith(message) AndAlso line.Contains("Critical"))
    End Sub

End Class
