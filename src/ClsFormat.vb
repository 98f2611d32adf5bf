''' <summary>
''' Holds one set of report layout options (margins, colours, header, body and footer fonts, widths
''' and flags) as private fields behind Friend properties. It moves them to and from the per-user
''' store used by VB's GetSetting and SaveSetting, under the application title passed in and the
''' section "Reports". GetReportsettings fills every persisted field, using a built-in default for
''' any missing key, and also derives RPNumCols. It must run before the properties are read, or they
''' return zero, False or empty text. Property setters change only memory, so SetReportsettings must
''' be called to keep edits, and it skips the three width and height keys while RPMonthly is True.
''' DeleteReportsettings clears the section so the next load falls back to all defaults.
''' </summary>
<System.Runtime.InteropServices.ProgId("ClsFormat_NET.ClsFormat")>
Public Class ClsFormat

#Region "|| Reports Section ||"

    Friend Property RPSideHide() As Boolean
        Get
            ' Assigning to the property name inside Get sets its return value, the pattern every
            ' getter in this region follows; no getter validates or converts.
            RPSideHide = _RPSideHide
        End Get
        Set(Value As Boolean)
            ' Setters store the value without range checks and write nothing to the settings
            ' store; an edit made here survives only if SetReportsettings runs afterwards.
            _RPSideHide = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded from key "PageSize" with the default 9 given as an Integer literal rather than text,
    ''' unlike most other defaults in GetReportsettings.
    ''' </summary>
    Friend Property RPPageSize() As Integer
        Get
            RPPageSize = _RPPageSize
        End Get
        Set(Value As Integer)
            _RPPageSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds an OLE colour integer; the load default is white, which ColorTranslator.ToOle gives as
    ''' 16777215, and ColorTranslator.FromOle reverses it to a Color.
    ''' </summary>
    Friend Property RPBackColor() As Integer
        Get
            RPBackColor = _RPBackColor
        End Get
        Set(value As Integer)
            _RPBackColor = value
        End Set
    End Property

    Friend Property RPTableBorder() As Integer
        Get
            RPTableBorder = _RPTableBorder
        End Get
        Set(Value As Integer)
            _RPTableBorder = Value
        End Set
    End Property

    ''' <summary>
    ''' Not read from or written to the settings store; GetReportsettings overwrites it with a value
    ''' computed from _RPCols and _RPHiddenCols, so a value set here lasts only until the next load.
    ''' </summary>
    Friend Property RPNumCols() As Integer
        Get
            RPNumCols = _RPNumCols
        End Get
        Set(Value As Integer)
            _RPNumCols = Value
        End Set
    End Property

    ''' <summary>
    ''' Persisted under "RDataWidth", but SetReportsettings writes it only when RPMonthly is False.
    ''' </summary>
    Friend Property RPDataWidth() As Integer
        Get
            RPDataWidth = _RPDataWidth
        End Get
        Set(Value As Integer)
            _RPDataWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Persisted under "RDescWidth" with a load default of 4333, and like RPDataWidth it is saved
    ''' only when RPMonthly is False.
    ''' </summary>
    Friend Property RPDescWidth() As Integer
        Get
            RPDescWidth = _RPDescWidth
        End Get
        Set(Value As Integer)
            _RPDescWidth = Value
        End Set
    End Property

    Friend Property RPFtrColor() As Integer
        Get
            RPFtrColor = _RPFtrColor
        End Get
        Set(Value As Integer)
            _RPFtrColor = Value
        End Set
    End Property

    Friend Property RPFtrFontBold() As Boolean
        Get
            RPFtrFontBold = _RPFtrFontBold
        End Get
        Set(Value As Boolean)
            _RPFtrFontBold = Value
        End Set
    End Property

    Friend Property RPFtrFontItalic() As Boolean
        Get
            RPFtrFontItalic = _RPFtrFontItalic
        End Get
        Set(Value As Boolean)
            _RPFtrFontItalic = Value
        End Set
    End Property

    Friend Property RPFtrFontName() As String
        Get
            RPFtrFontName = _RPFtrFontName
        End Get
        Set(Value As String)
            _RPFtrFontName = Value
        End Set
    End Property


    Friend Property RPFtrFontSize() As Integer
        Get
            RPFtrFontSize = _RPFtrFontSize
        End Get
        Set(Value As Integer)
            _RPFtrFontSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Header text colour as an OLE integer; the load default is black, which ToOle gives as 0.
    ''' </summary>
    Friend Property RPHdrColor() As Integer
        Get
            RPHdrColor = _RPHdrColor
        End Get
        Set(Value As Integer)
            _RPHdrColor = Value
        End Set
    End Property

    Friend Property RPHdrFontBold() As Boolean
        Get
            RPHdrFontBold = _RPHdrFontBold
        End Get
        Set(Value As Boolean)
            _RPHdrFontBold = Value
        End Set
    End Property

    Friend Property RPHdrFontItalic() As Boolean
        Get
            RPHdrFontItalic = _RPHdrFontItalic
        End Get
        Set(Value As Boolean)
            _RPHdrFontItalic = Value
        End Set
    End Property

    Friend Property RPHdrFontName() As String
        Get
            RPHdrFontName = _RPHdrFontName
        End Get
        Set(Value As String)
            _RPHdrFontName = Value
        End Set
    End Property

    Friend Property RPHdrFontSize() As Integer
        Get
            RPHdrFontSize = _RPHdrFontSize
        End Get
        Set(Value As Integer)
            _RPHdrFontSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Load default is RGB(200, 200, 200), a mid grey stored as the integer 13158600.
    ''' </summary>
    Friend Property RPHilightColor() As Integer
        Get
            RPHilightColor = _RPHilightColor
        End Get
        Set(Value As Integer)
            _RPHilightColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _RPLineColor, and its settings key is "LineColor", so the property's
    ''' spelling differs from both.
    ''' </summary>
    Friend Property RPLineColour() As Integer
        Get
            RPLineColour = _RPLineColor
        End Get
        Set(Value As Integer)
            _RPLineColor = Value
        End Set
    End Property

    Friend Property RPLineWidth() As Integer
        Get
            RPLineWidth = _RPLineWidth
        End Get
        Set(Value As Integer)
            _RPLineWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Separate from RPLineWidth: this one is stored under "TblLineWidth" with default 0, while
    ''' RPLineWidth uses "LineWidth" with default 2.
    ''' </summary>
    Friend Property RPTableLineWidth() As Integer
        Get
            RPTableLineWidth = _RPTableLineWidth
        End Get
        Set(value As Integer)
            _RPTableLineWidth = value
        End Set
    End Property

    Friend Property RPMainColor() As Integer
        Get
            RPMainColor = _RPMainColor
        End Get
        Set(Value As Integer)
            _RPMainColor = Value
        End Set
    End Property

    Friend Property RPMainFontBold() As Boolean
        Get
            RPMainFontBold = _RPMainFontBold
        End Get
        Set(Value As Boolean)
            _RPMainFontBold = Value
        End Set
    End Property

    Friend Property RPMainFontItalic() As Boolean
        Get
            RPMainFontItalic = _RPMainFontItalic
        End Get
        Set(Value As Boolean)
            _RPMainFontItalic = Value
        End Set
    End Property

    Friend Property RPMainFontName() As String
        Get
            RPMainFontName = _RPMainFontName
        End Get
        Set(Value As String)
            _RPMainFontName = Value
        End Set
    End Property

    Friend Property RPMainFontSize() As Integer
        Get
            RPMainFontSize = _RPMainFontSize
        End Get
        Set(Value As Integer)
            _RPMainFontSize = Value
        End Set
    End Property

    Friend Property RPMarginHeader() As Integer
        Get
            RPMarginHeader = _RPMarginHeader
        End Get
        Set(Value As Integer)
            _RPMarginHeader = Value
        End Set
    End Property

    Friend Property RPMarginLeft() As Integer
        Get
            RPMarginLeft = _RPMarginLeft
        End Get
        Set(Value As Integer)
            _RPMarginLeft = Value
        End Set
    End Property

    Friend Property RPMarginRight() As Integer
        Get
            RPMarginRight = _RPMarginRight
        End Get
        Set(Value As Integer)
            _RPMarginRight = Value
        End Set
    End Property

    Friend Property RPMarginTop() As Integer
        Get
            RPMarginTop = _RPMarginTop
        End Get
        Set(Value As Integer)
            _RPMarginTop = Value
        End Set
    End Property

    Friend Property RPMarginBottom() As Integer
        Get
            RPMarginBottom = _RPMarginBottom
        End Get
        Set(Value As Integer)
            _RPMarginBottom = Value
        End Set
    End Property

    Friend Property RPMarginFooter() As Integer
        Get
            RPMarginFooter = _RPMarginFooter
        End Get
        Set(Value As Integer)
            _RPMarginFooter = Value
        End Set
    End Property

    Friend Property RPPageBorder() As Integer
        Get
            RPPageBorder = _RPPageBorder
        End Get
        Set(Value As Integer)
            _RPPageBorder = Value
        End Set
    End Property

    ''' <summary>
    ''' Load default is 0, and it is among the three values SetReportsettings skips while RPMonthly
    ''' is True.
    ''' </summary>
    Friend Property RPRowHeight() As Integer
        Get
            RPRowHeight = _RPRowHeight
        End Get
        Set(Value As Integer)
            _RPRowHeight = Value
        End Set
    End Property

    Friend Property RPOrientation() As Integer
        Get
            RPOrientation = _RPOrientation
        End Get
        Set(Value As Integer)
            _RPOrientation = Value
        End Set
    End Property

    Friend Property RPShowMargins() As Boolean
        Get
            RPShowMargins = _RPShowMargins
        End Get
        Set(Value As Boolean)
            _RPShowMargins = Value
        End Set
    End Property

    Friend Property AlignTopBottom() As Boolean
        Get
            AlignTopBottom = _AlignTopBottom
        End Get
        Set(Value As Boolean)
            _AlignTopBottom = Value
        End Set
    End Property

    Friend Property AlignDataColumnsRight() As Boolean
        Get
            AlignDataColumnsRight = _AlignDataColumnsRight
        End Get
        Set(Value As Boolean)
            _AlignDataColumnsRight = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _Monthly and never persisted itself; its only effect in this class is to stop
    ''' SetReportsettings from saving the description width, data width and row height.
    ''' </summary>
    Friend Property RPMonthly() As Boolean
        Get
            RPMonthly = _Monthly
        End Get
        Set(Value As Boolean)
            _Monthly = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored under "FtrAlignment" with a load default of 2.
    ''' </summary>
    Friend Property RPFtrAlignment() As Integer
        Get
            RPFtrAlignment = _RPFtrAlignment
        End Get
        Set(Value As Integer)
            _RPFtrAlignment = Value
        End Set
    End Property

    ''' <summary>
    ''' Not loaded or saved by any method here, so it stays Nothing until a caller sets it.
    ''' </summary>
    Friend Property RPFtrPageNumber() As String
        Get
            RPFtrPageNumber = _RPFtrPageNumber
        End Get
        Set(Value As String)
            _RPFtrPageNumber = Value
        End Set
    End Property

    Friend Property RPShowRowNumbers() As Boolean
        Get
            RPShowRowNumbers = _RPShowRowNumbers
        End Get
        Set(Value As Boolean)
            _RPShowRowNumbers = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored under "CashFlowMonth"; the load default is 1.
    ''' </summary>
    Friend Property RPCashFlowMonth() As Integer
        Get
            RPCashFlowMonth = _RPCashFlowMonth
        End Get

        Set(value As Integer)
            _RPCashFlowMonth = value
        End Set
    End Property

    ''' <summary>
    ''' Stored under "CashFlowDay"; the load default is 28.
    ''' </summary>
    Friend Property RPCashFlowDay() As Integer
        Get
            RPCashFlowDay = _RPCashFlowDay
        End Get
        Set(value As Integer)
            _RPCashFlowDay = value
        End Set
    End Property

    ''' <summary>
    ''' Value-type fields start at 0 or False and the name strings start empty; these initial values
    ''' apply until GetReportsettings replaces them.
    ''' </summary>
    Private _AlignTopBottom As Boolean
    Private _AlignDataColumnsRight As Boolean
    Private _RPReportName As String = "" ' name of the report to save formatting against
    Private _RPMarginTop As Integer  ' margin at top of the page
    Private _RPMarginHeader As Integer ' margin at bottom of the header
    Private _RPMarginLeft As Integer  ' left margin
    Private _RPMarginRight As Integer  ' right margin
    Private _RPMarginBottom As Integer  ' bottom margin
    Private _RPMarginFooter As Integer ' margin at top of footer
    Private _RPPageBorder As Integer  ' width of page border
    Private _RPBackColor As Integer ' background color
    Private _RPHdrColor As Integer  ' font color
    Private _RPHdrFontName As String = "" ' font face name
    Private _RPHdrFontSize As Integer  ' font size
    Private _RPHdrFontBold As Boolean  ' font bold
    Private _RPHdrFontItalic As Boolean  ' font italic
    Private _RPMainColor As Integer  ' font color
    Private _RPMainFontName As String = "" ' font face name
    Private _RPMainFontSize As Integer  ' font size
    Private _RPMainFontItalic As Boolean  ' font italic
    Private _RPMainFontBold As Boolean  ' font bold
    Private _RPFtrColor As Integer   ' font color
    Private _RPFtrFontName As String = ""  ' font face name
    Private _RPFtrFontSize As Integer  ' font size
    Private _RPFtrFontBold As Boolean  ' font bold
    Private _RPFtrFontItalic As Boolean  ' font italic
    Private _RPDescWidth As Integer
    Private _RPDataWidth As Integer
    Private _RPRowHeight As Integer
    Private _RPTableBorder As Integer
    Private _RPLineWidth As Integer  ' width of the header and footer lines
    Private _RPTableLineWidth As Integer  ' width of the lines within the table
    Private _RPHilightColor As Integer
    Private _RPLineColor As Integer
    Private _RPOrientation As Integer
    ''' <summary>
    ''' Neither field has a property; GetReportsettings reads both only to compute _RPNumCols.
    ''' </summary>
    Private _RPCols As Integer
    Private _RPHiddenCols As Integer
    Private _RPNumCols As Integer
    Private _RPShowMargins As Boolean
    Private _Monthly As Boolean
    Private _RPPageSize As Integer
    Private _RPSideHide As Boolean
    Private _RPFtrAlignment As Integer
    ''' <summary>
    ''' Starts as Nothing rather than an empty string, unlike the font names, so a caller testing it
    ''' must allow for Nothing.
    ''' </summary>
    Private _RPFtrPageNumber As String = Nothing
    Private _RPShowRowNumbers As Boolean
    Private _RPCashFlowMonth As Integer
    Private _RPCashFlowDay As Integer

    ''' <summary>
    ''' Reads each key from section "Reports" under asAppTitle, returning the default when the key
    ''' is absent. The string result is converted implicitly to the field's type, which needs Option
    ''' Strict Off. A stored value that cannot convert, such as "abc" for MarginTop, throws
    ''' InvalidCastException; fields assigned before that point keep their new values and later ones
    ''' keep their old ones.
    ''' </summary>
    Friend Sub GetReportsettings(asAppTitle As String)
        'This procedure reads report settings. Reports builder saves settings locally, report views use these settings to set margins and layout
        _RPMarginTop = GetSetting(asAppTitle, "Reports", "MarginTop", "576")
        ' Header margin defaults to 0 while the top margin above defaults to "576"; each key falls
        ' back independently, so a partly written store gives a mix of saved and default values.
        _RPMarginHeader = GetSetting(asAppTitle, "Reports", "MarginHeader", "0")
        _RPMarginLeft = GetSetting(asAppTitle, "Reports", "MarginLeft", "677")
        _RPMarginRight = GetSetting(asAppTitle, "Reports", "MarginRight", "677")
        _RPMarginBottom = GetSetting(asAppTitle, "Reports", "MarginBottom", "576")
        ' Footer margin defaults to "40", far smaller than the "576" default for the bottom
        ' margin.
        _RPMarginFooter = GetSetting(asAppTitle, "Reports", "MarginFooter", "40")
        _RPPageBorder = GetSetting(asAppTitle, "Reports", "PageBorder", "3")
        ' The default is built as text, since GetSetting takes a string default; white becomes
        ' "16777215", which converts back to the Integer field.
        _RPBackColor = GetSetting(asAppTitle, "Reports", "BackColor", ColorTranslator.ToOle(Color.White).ToString)
        _RPLineColor = GetSetting(asAppTitle, "Reports", "LineColor", ColorTranslator.ToOle(Color.Black).ToString)
        _RPLineWidth = GetSetting(asAppTitle, "Reports", "LineWidth", "2")
        _RPTableLineWidth = GetSetting(asAppTitle, "Reports", "TblLineWidth", "0")
        _RPTableBorder = GetSetting(asAppTitle, "Reports", "TableBorder", "0")
        _RPHdrColor = GetSetting(asAppTitle, "Reports", "HdrFColor", ColorTranslator.ToOle(Color.Black).ToString)
        _RPHdrFontName = GetSetting(asAppTitle, "Reports", "HeaderFont", "Verdana")
        _RPHdrFontSize = GetSetting(asAppTitle, "Reports", "HeaderFSize", "14")
        ' Boolean keys hold "True" or "False", the text SaveSetting writes from a Boolean, so a
        ' saved flag reads back to the same value.
        _RPHdrFontBold = GetSetting(asAppTitle, "Reports", "HeaderFBold", "True")
        _RPHdrFontItalic = GetSetting(asAppTitle, "Reports", "HeaderFItalic", "False")
        _RPMainColor = GetSetting(asAppTitle, "Reports", "MainFColor", ColorTranslator.ToOle(Color.Black).ToString)
        _RPMainFontName = GetSetting(asAppTitle, "Reports", "MainFont", "Arial")
        ' Body font defaults to Arial at size 8, while the header and footer fonts default to
        ' Verdana.
        _RPMainFontSize = GetSetting(asAppTitle, "Reports", "MainFSize", "8")
        _RPMainFontBold = GetSetting(asAppTitle, "Reports", "MainFBold", "False")
        _RPMainFontItalic = GetSetting(asAppTitle, "Reports", "MainFItalic", "False")
        _RPFtrColor = GetSetting(asAppTitle, "Reports", "FtrFColor", ColorTranslator.ToOle(Color.Black).ToString)
        _RPFtrFontName = GetSetting(asAppTitle, "Reports", "FtrFont", "Verdana")
        _RPFtrFontSize = GetSetting(asAppTitle, "Reports", "FtrFSize", "8")
        _RPFtrFontBold = GetSetting(asAppTitle, "Reports", "FtrFBold", "False")
        _RPFtrFontItalic = GetSetting(asAppTitle, "Reports", "FtrFItalic", "False")
        ' RGB returns an Integer: 200 + 200 * 256 + 200 * 65536 = 13158600, which is converted to
        ' text for the default and back to Integer for the field.
        _RPHilightColor = GetSetting(asAppTitle, "Reports", "HiliteColor", RGB(200, 200, 200))
        _RPOrientation = GetSetting(asAppTitle, "Reports", "ROrientation", "0")
        ' The Integer 9 is converted to the string default that GetSetting expects.
        _RPPageSize = GetSetting(asAppTitle, "Reports", "PageSize", 9)
        _RPSideHide = GetSetting(asAppTitle, "Reports", "SideHide", "False")
        ' Footer alignment defaults to 2; SetReportsettings writes it back under the same
        ' "FtrAlignment" key.
        _RPFtrAlignment = GetSetting(asAppTitle, "Reports", "FtrAlignment", "2")
        _RPShowMargins = GetSetting(asAppTitle, "Reports", "RShowMargins", "True")
        _AlignTopBottom = GetSetting(asAppTitle, "Reports", "AlignTopBottom", "True")
        _AlignDataColumnsRight = GetSetting(asAppTitle, "Reports", "AlignDataColumnsRight", "True")
        _RPShowRowNumbers = GetSetting(asAppTitle, "Reports", "ShowRowNumbers", "False")
        ' The two cash-flow values are read as separate integers; nothing here checks that the day
        ' fits the month.
        _RPCashFlowMonth = GetSetting(asAppTitle, "Reports", "CashFlowMonth", "1")
        _RPCashFlowDay = GetSetting(asAppTitle, "Reports", "CashFlowDay", "28")
        ' These three keys are written only for non-monthly layouts, so after a monthly session
        ' they still hold the last non-monthly values.
        _RPDescWidth = GetSetting(asAppTitle, "Reports", "RDescWidth", "4333")
        _RPDataWidth = GetSetting(asAppTitle, "Reports", "RDataWidth", "2000")
        _RPRowHeight = GetSetting(asAppTitle, "Reports", "RRowHeight", "0")
        ' Worked example: with _RPCols = 8 and _RPHiddenCols = 2, this gives 8 - (2 + 1) = 5. With
        ' both fields at 0 the result is -1, because the hidden count plus one is always
        ' subtracted.
        _RPNumCols = _RPCols - (_RPHiddenCols + 1)
    End Sub   'GetReportsettings
    ''' <summary>
    ''' Writes each field as text under the same keys GetReportsettings reads. For example, 576
    ''' becomes "576" and True becomes "True", so a save followed by a load returns the same values.
    ''' RPNumCols, RPFtrPageNumber and RPMonthly are not written.
    ''' </summary>
    Friend Sub SetReportsettings(asAppTitle As String)
        'This procedure saves report settings to settings file.
        'report builder calls this after closing the format form
        SaveSetting(asAppTitle, "Reports", "MarginTop", _RPMarginTop)
        ' The write order does not matter, because each key is saved independently; a failure
        ' partway leaves earlier keys updated and later keys with their previous stored values.
        SaveSetting(asAppTitle, "Reports", "MarginHeader", _RPMarginHeader)
        SaveSetting(asAppTitle, "Reports", "MarginLeft", _RPMarginLeft)
        SaveSetting(asAppTitle, "Reports", "MarginRight", _RPMarginRight)
        SaveSetting(asAppTitle, "Reports", "MarginBottom", _RPMarginBottom)
        SaveSetting(asAppTitle, "Reports", "MarginFooter", _RPMarginFooter)
        SaveSetting(asAppTitle, "Reports", "PageBorder", _RPPageBorder)
        SaveSetting(asAppTitle, "Reports", "BackColor", _RPBackColor)
        SaveSetting(asAppTitle, "Reports", "LineColor", _RPLineColor)
        SaveSetting(asAppTitle, "Reports", "LineWidth", _RPLineWidth)
        SaveSetting(asAppTitle, "Reports", "TblLineWidth", _RPTableLineWidth)
        SaveSetting(asAppTitle, "Reports", "TableBorder", _RPTableBorder)
        SaveSetting(asAppTitle, "Reports", "HdrFColor", _RPHdrColor)
        SaveSetting(asAppTitle, "Reports", "HeaderFont", _RPHdrFontName)
        SaveSetting(asAppTitle, "Reports", "HeaderFSize", _RPHdrFontSize)
        SaveSetting(asAppTitle, "Reports", "HeaderFBold", _RPHdrFontBold)
        SaveSetting(asAppTitle, "Reports", "HeaderFItalic", _RPHdrFontItalic)
        SaveSetting(asAppTitle, "Reports", "MainFColor", _RPMainColor)
        SaveSetting(asAppTitle, "Reports", "MainFont", _RPMainFontName)
        SaveSetting(asAppTitle, "Reports", "MainFSize", _RPMainFontSize)
        SaveSetting(asAppTitle, "Reports", "MainFBold", _RPMainFontBold)
        SaveSetting(asAppTitle, "Reports", "MainFItalic", _RPMainFontItalic)
        SaveSetting(asAppTitle, "Reports", "FtrFColor", _RPFtrColor)
        SaveSetting(asAppTitle, "Reports", "FtrFont", _RPFtrFontName)
        SaveSetting(asAppTitle, "Reports", "FtrFSize", _RPFtrFontSize)
        SaveSetting(asAppTitle, "Reports", "FtrFBold", _RPFtrFontBold)
        SaveSetting(asAppTitle, "Reports", "FtrFItalic", _RPFtrFontItalic)
        ' The highlight colour is written as its integer text, such as "13158600", so the next
        ' load returns the exact value even when it came from the RGB default.
        SaveSetting(asAppTitle, "Reports", "HiliteColor", _RPHilightColor)
        SaveSetting(asAppTitle, "Reports", "ROrientation", _RPOrientation)
        SaveSetting(asAppTitle, "Reports", "PageSize", _RPPageSize)
        SaveSetting(asAppTitle, "Reports", "SideHide", _RPSideHide)
        SaveSetting(asAppTitle, "Reports", "RShowMargins", _RPShowMargins)
        SaveSetting(asAppTitle, "Reports", "AlignTopBottom", _AlignTopBottom)
        SaveSetting(asAppTitle, "Reports", "AlignDataColumnsRight", _AlignDataColumnsRight)
        SaveSetting(asAppTitle, "Reports", "FtrAlignment", _RPFtrAlignment)
        SaveSetting(asAppTitle, "Reports", "ShowRowNumbers", _RPShowRowNumbers)
        SaveSetting(asAppTitle, "Reports", "CashFlowMonth", _RPCashFlowMonth)
        SaveSetting(asAppTitle, "Reports", "CashFlowDay", _RPCashFlowDay)
        ' While RPMonthly is True, the stored widths and row height are left as they were, so the
        ' next GetReportsettings returns the last values saved with RPMonthly False rather than
        ' the monthly ones.
        If Not _Monthly Then
            SaveSetting(asAppTitle, "Reports", "RDescWidth", _RPDescWidth)
            SaveSetting(asAppTitle, "Reports", "RDataWidth", _RPDataWidth)
            SaveSetting(asAppTitle, "Reports", "RRowHeight", _RPRowHeight)
        End If
    End Sub  'SetReportsettings
    ''' <summary>
    ''' Removes the whole "Reports" section for asAppTitle at once. After this, every key read by
    ''' GetReportsettings is missing and each field takes its built-in default on the next load.
    ''' </summary>
    Friend Sub DeleteReportsettings(asAppTitle As String)
        'register has been removed, delete any older settings
        DeleteSetting(asAppTitle, "Reports")
    End Sub
#End Region

End Class
