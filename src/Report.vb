' Abstract base for reports that subclasses fill in through MakeDoc. The public constructor stores
' the shared global object, loads the report format settings and then loads the two logo images,
' recording the outcome in SuccessfullyLoaded, so callers should check that flag before printing.
' Subclasses draw with the protected images and header and footer heights, and callers pass in
' owner and farm names, the grid, hidden columns and an export flag through properties.
Option Explicit On

Imports System.Drawing.Image
Imports BrisaLinCommon.ClsGlobal
Imports System.IO
Imports C1.C1Preview
Imports C1.Win.C1Report
Imports C1.C1Preview.Export
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid.Classic
Imports BrisaLinCommon

Public MustInherit Class Report
    Protected moFormatObj As ClsFormat
    Private _picRedSky As Image
    Private _picCoLogo As Image
    Private _headerHeight As Double
    Private _footerHeight As Double
    Private _hiddenColumns As Integer = -1 'Don't hide anything
    Private _ownerName As String = ""
    Private _farmName As String = ""
    Private _grid As C1FlexGridClassic
    Private _isExporting As Boolean
    Private _successfullyLoaded As Boolean

    ''' <summary>
    ''' Each subclass builds its report into the given print document and defines what the returned
    ''' string means.
    ''' </summary>
    Public MustOverride Function MakeDoc(ByVal doc As C1PrintDocument) As String

    ''' <summary>
    ''' This constructor skips the global assignment, settings and logo loading, so the images stay
    ''' Nothing and SuccessfullyLoaded stays False unless a subclass sets them.
    ''' </summary>
    Protected Sub New()

    End Sub

    Public Sub New(ByRef glob As ClsGlobal)
        ' The global must be stored before loadPics runs, because loadPics reads LogoPath from its
        ' Settings.
        BrisaLinCommonclsGlobal_definst = glob
        moFormatObj = New ClsFormat()
        ' Get the report settings
        moFormatObj.GetReportsettings("Red Sky")
        loadPics()
    End Sub

    Public Overridable Sub CleanUp()

    End Sub

    ''' <summary>
    ''' Checks that the bundled logo exists and that its MD5 matches a fixed hash before loading
    ''' anything, so a missing or altered file leaves both images unset and marks the report as not
    ''' loaded.
    ''' </summary>
    Private Sub loadPics()
        Dim redSkyLogo As String = Application.StartupPath + "\Images\RedSkyRep.bmp"
        Dim companyLogo As String = BrisaLinCommonclsGlobal_definst.Settings.LogoPath
        Dim isLoaded As Boolean = True

        Try
            If IO.File.Exists(redSkyLogo) Then
                If MD5CalcFile(redSkyLogo) <> "63d71daad67fa9d3bdf2aede912d1ba7" Then
                    MessageBox.Show("Red Sky has determined that the Red Sky logo has been changed." & Environment.NewLine &
                                    "Please change this logo back to the Red Sky logo or if this is not possible, then please reinstall Red Sky before attempting to print the reports.",
                                    "CalroMex",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Error,
                                    MessageBoxDefaultButton.Button1)
                    isLoaded = False
                Else
                    ' Image.FromFile keeps the file open while the Image lives.
                    PicRedSky = FromFile(redSkyLogo)
                    If File.Exists(companyLogo) Then
                        PicCoLogo = FromFile(companyLogo)
                    Else
                        MessageBox.Show("Red Sky cannot find your company's logo file at:" & Environment.NewLine &
                                        companyLogo & Environment.NewLine &
                                        "Red Sky has reset your logo to the default Red Sky logo file.",
                                        "CalroMex",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information,
                                        MessageBoxDefaultButton.Button1)
                        ' Falls back to the bundled logo and saves its path as LogoPath, so later
                        ' reports find a file and do not show this message again.
                        PicCoLogo = FromFile(redSkyLogo)
                        BrisaLinCommonclsGlobal_definst.Settings.LogoPath = redSkyLogo
                        BrisaLinCommonclsGlobal_definst.Settings.Save()
                    End If
                End If
            Else
                MessageBox.Show("Red Sky cannot find the Red Sky logo file." & Environment.NewLine & _
                                "Please reinstall Red Sky before retrying to print reports.", _
                                "CalroMex", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error, _
                                MessageBoxDefaultButton.Button1)
                isLoaded = False
            End If
        Catch ex As Exception
            Dim errMsg As String = "Error in loadPics. Error message:" & Environment.NewLine & ex.ToString
            RecordError(errMsg, vbCritical)
            isLoaded = False
        End Try

        ' The flag is written only here, once all branches have run, so it is False whenever
        ' either check failed or an exception occurred.
        SuccessfullyLoaded = isLoaded

    End Sub

    Public Property OwnerName As String
        Get
            Return _ownerName
        End Get
        Set(ByVal value As String)
            _ownerName = value
        End Set
    End Property

    Public Property FarmName As String
        Get
            Return _farmName
        End Get
        Set(ByVal value As String)
            _farmName = value
        End Set
    End Property

    ''' <summary>
    ''' Overridable so a subclass can react when the hidden-column setting changes. The base class
    ''' only stores the value.
    ''' </summary>
    Public Overridable Property HiddenColumns As Integer
        Get
            Return _hiddenColumns
        End Get
        Set(ByVal value As Integer)
            _hiddenColumns = value
        End Set
    End Property

    Public Property Grid As C1FlexGridClassic
        Get
            Return _grid
        End Get
        Set(ByVal value As C1FlexGridClassic)
            _grid = value
        End Set
    End Property

    Public Property Formatting As ClsFormat
        Get
            Return moFormatObj
        End Get
        Set(ByVal value As ClsFormat)
            moFormatObj = value
        End Set
    End Property

    ''' <summary>
    ''' Only stored here. Subclasses can read it to tell export runs from printing.
    ''' </summary>
    Public Property IsExporting As Boolean
        Get
            Return _isExporting
        End Get
        Set(ByVal value As Boolean)
            _isExporting = value
        End Set
    End Property

    Public Property SuccessfullyLoaded As Boolean
        Get
            Return _successfullyLoaded
        End Get
        Set(ByVal value As Boolean)
            _successfullyLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing when the bundled logo was missing or altered, or loading threw before it was
    ''' assigned.
    ''' </summary>
    Protected Property PicRedSky As Image
        Get
            Return _picRedSky
        End Get
        Set(ByVal value As Image)
            _picRedSky = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the bundled logo when the company logo file was not found.
    ''' </summary>
    Protected Property PicCoLogo As Image
        Get
            Return _picCoLogo
        End Get
        Set(ByVal value As Image)
            _picCoLogo = value
        End Set
    End Property

    ''' <summary>
    ''' Never set in this class, so it is 0 until a subclass assigns it. FooterHeight works the same
    ''' way.
    ''' </summary>
    Protected Property HeaderHeight As Double
        Get
            Return _headerHeight
        End Get
        Set(ByVal value As Double)
            _headerHeight = value
        End Set
    End Property

    Protected Property FooterHeight As Double
        Get
            Return _footerHeight
        End Get
        Set(ByVal value As Double)
            _footerHeight = value
        End Set
    End Property


End Class
