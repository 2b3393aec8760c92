' Part of a user control that wraps a C1PrintDocument and a C1PrintPreview, turning their events
' into the control's own events and defining the settings types and zoom properties callers use.
' Preview page changes, new document pages and rendered table cells arrive from the library and
' are re-raised as BeforeUserPage, OnNewPage and AfterTableCell. The zoom properties keep no state
' of their own except ZoomStep; they read and write DocPreview.PreviewPane directly, so they
' always show the pane's current state. The drawing coordinates live in m_y1, m_x2 and m_y2,
' fields declared in another part of the class.
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports C1.C1PrintDocument
Imports C1.Win.C1PrintPreview

Partial Public Class FenreVia
    Inherits System.Windows.Forms.UserControl

#Region "Public "

#Region " Events "

    ''' <summary>
    ''' Has no Handles clause, so it only runs once attached with AddHandler. It passes the
    ''' preview's e.PageIdx on unchanged as NewPage, so BeforeUserPage numbers pages the same way
    ''' the preview does.
    ''' </summary>
    Private Sub DocPreview_PageChanged(ByVal sender As Object, ByVal e As C1.Win.C1PrintPreview.PageChangedArgs)
        RaiseEvent BeforeUserPage(e.PageIdx)
    End Sub

    ''' <summary>
    ''' There is no Handles clause either, so it must be attached to the document with AddHandler.
    ''' It runs for every new page, the first one and automatic breaks included. Borders are drawn
    ''' before OnNewPage, so a handler draws on top of them. The event carries no page number.
    ''' </summary>
    Private Sub Doc_NewPageStarted(ByVal sender As C1.C1PrintDocument.C1PrintDocument, ByVal e As C1.C1PrintDocument.NewPageStartedEventArgs)
        ' Runs before handlers of OnNewPage, so page borders exist on every page even when no
        ' handler is attached.
        DrawPageBorders()
        RaiseEvent OnNewPage()
    End Sub

    ''' <summary>
    ''' Raises AfterTableCell for each cell of the current table as it is placed on its page, while
    ''' that page is current: row 0 is the header and body rows count from 1, columns from 1 (as in
    ''' TableCell); the cell's area is in twips.
    ''' </summary>
    Private Sub CurrentTableRO_CellRendered(ByVal sender As Object, ByVal e As TableCellRenderedEventArgs) Handles CurrentTableRO.CellRendered
        ' The header band is matched by reference against the table's Header and mapped to 0. Body
        ' rows are shifted by one, so library row 4 becomes row 5.
        Dim row As Integer = If(e.Band Is CurrentTableRO.Header, 0, e.Row + 1)
        ' Columns are shifted the same way, so library column 0 becomes 1. KeepFiring is always
        ' passed as True.
        RaiseEvent AfterTableCell(row, e.Column + 1, e.Area.Left, e.Area.Top, e.Area.Right, e.Area.Bottom, e.Text, True)
    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' The members are numbered 0 to 14 in the order they are declared, so inserting a member in
    ''' the middle renumbers every member after it.
    ''' </summary>
    Public Enum ActionEnum
        paNone
        paPrintFile
        paChoosePrintFile
        paStartDoc
        paNewPage
        paNewCol
        paEndDoc
        paAbortDoc
        paPrintPage
        paChoosePrintPage
        paCopyPage
        paPrintAll
        paChoosePrintAll
        paChoosePrinter
        paPageSetup
    End Enum
    Public Enum DialogType
        pdPrinterSetup
        pdPageSetup
        pdPrint
        ''' <summary>
        ''' Setting 100 here starts a new run, so pdGetToPage is 101 and pdGetToFile is 102. The
        ''' first three members stay 0, 1 and 2.
        ''' </summary>
        pdGetFromPage = 100
        pdGetToPage
        pdGetToFile
    End Enum
#Region "New Enums"
    Public Enum DrawSettings
        doNothing
        doLine
        doRectangle
        doEllipse
    End Enum
    Public Enum DrawBackStyleSettings
        bkTransparent
        bkOpaque
    End Enum
    Public Enum AbortWindowPosSettings
        awAppWindow
        awScreenCenter
    End Enum
    ''' <summary>
    ''' The first nine members run across a row and then down: Top is 0 to 2, Bottom is 3 to 5 and
    ''' Middle is 6 to 8. So value Mod 3 gives left, center or right, and value \ 3 gives the
    ''' vertical row. For example, vppaCenterMiddle is 7, which gives 7 Mod 3 = 1 (center) and 7 \ 3
    ''' = 2 (middle).
    ''' </summary>
    Public Enum AlignSettings
        vppaLeftTop
        vppaCenterTop
        vppaRightTop
        vppaLeftBottom
        vppaCenterBottom
        vppaRightBottom
        vppaLeftMiddle
        vppaCenterMiddle
        vppaRightMiddle
        vppaClip
        vppaZoom
        vppaStretch
        vppaTile
    End Enum
    Public Enum BrushStyleSettings
        bsSolid
        bsTransparent
        bsHorzLine
        bsVertLine
        bsDiagonalUp
        bsDiagonalDown
        bsCross
        bsDiagonalCross
    End Enum
    ''' <summary>
    ''' The values start at 1, not 0, so a ColorModeSettings left at its default of 0 matches no
    ''' member.
    ''' </summary>
    Public Enum ColorModeSettings
        cmMonochrome = 1
        cmColor = 2
    End Enum
    Public Enum DuplexSettings
        dupDefault
        dupSimplex
        dupVertical
        dupHorizontal
    End Enum
    Public Enum ExportFormatSettings
        vpxPlainHTML
        vpxDHTML
        vpxPagedHTML
        vpxPagedDHTML
        vpxRTF
    End Enum
    Public Enum NavBarSettings
        vpnbNone
        vpnbTop
        vpnbBottom
        vpnbTopPrint
        vpnbBottomPrint
    End Enum
    Public Enum OrientationSettings
        orPortrait
        orLandscape
    End Enum
    ''' <summary>
    ''' The first eight members line up by value with TableBorderSettings, from None = 0 to All = 7.
    ''' At 8 they split: pbColTop here, tbBoxRows there.
    ''' </summary>
    Public Enum PageBorderSettings
        pbNone
        pbBottom
        pbTop
        pbTopBottom
        pbBox
        pbColumns
        pbColTopBottom
        pbAll
        pbColTop
        pbColBottom
    End Enum
    ''' <summary>
    ''' The values are explicit and have gaps (12 and 13 are unused, and binUser jumps to 256), so a
    ''' stored number keeps its meaning even if members are reordered.
    ''' </summary>
    Public Enum PaperBinSettings
        binUpper = 1
        binLower = 2
        binMiddle = 3
        binManual = 4
        binEnvelope = 5
        binEnvManual = 6
        binAuto = 7
        binTractor = 8
        binSmallFmt = 9
        binLargeFmt = 10
        binLargeCapacity = 11
        binCassette = 14
        binFormSource = 15
        binUser = 256
    End Enum
    ''' <summary>
    ''' The sizes run without gaps from 1 to 42, and then pprUser jumps to 256. The member named ppr
    ''' is 42.
    ''' </summary>
    Public Enum PaperSizeSettings
        pprLetter = 1
        pprLetterSmall = 2
        pprTabloid = 3
        pprLedger = 4
        pprLegal = 5
        pprStatement = 6
        pprExecutive = 7
        pprA3 = 8
        pprA4 = 9
        pprA4Small = 10
        pprA5 = 11
        pprB4 = 12
        pprB5 = 13
        pprFolio = 14
        pprQuarto = 15
        ppr10x14 = 16
        ppr11x17 = 17
        pprNote = 18
        pprEnv9 = 19
        pprEnv10 = 20
        pprEnv11 = 21
        pprEnv12 = 22
        pprEnv14 = 23
        pprCSheet = 24
        pprDSheet = 25
        pprESheet = 26
        pprEnvDL = 27
        pprEnvC5 = 28
        pprEnvC3 = 29
        pprEnvC4 = 30
        pprEnvC6 = 31
        pprEnvC65 = 32
        pprEnvB4 = 33
        pprEnvB5 = 34
        pprEnvB6 = 35
        pprEnvItaly = 36
        pprEnvMonarch = 37
        pprEnvPersonal = 38
        pprFanfoldUS = 39
        pprFanfoldStdGerman = 40
        pprFanfoldLglGerman = 41
        ppr = 42
        pprUser = 256
    End Enum
    Public Enum PenSettings
        psSolid
        psDash
        psDot
        psDashDot
        psDashDotDot
        psTransparent
        psInsideSolid
    End Enum
    ''' <summary>
    ''' The quality levels are negative and go down as quality rises, from Draft at -1 to High at
    ''' -4. Zero is kept for Other.
    ''' </summary>
    Public Enum PrintQualitySettings
        pqDraft = -1
        pqLow = -2
        pqMedium = -3
        pqHigh = -4
        Other = 0
    End Enum
    Public Enum PrinterErrorSettings
        vperAlreadyPrinting
        vperCantAccessPrinter
        vperCantInBrowser
        vperCantStartJob
        vperControlIncapable
        vperDeviceIncapable
        vperUserAborted
    End Enum
    Public Enum ReadyStateSettings
        vpstEmpty
        vpstLoading
        vpstReady
        vpstOpen
        vpstSaving
        vpstPrinting
    End Enum
    ''' <summary>
    ''' An unnumbered member takes the value after the one before it, so the declared order is not
    ''' the numeric order. Together the groups cover 0 to 45 with each value used once. Rows are 0
    ''' to 12, column width to source are 13 to 16, ColSpan to PictureAlign are 17 to 30, column
    ''' align to skip repeats are 31 to 33, row spacing to KeepTogether are 34 to 40, RowSpan and
    ''' Vertical are 41 and 42, and column borders are 43 to 45. A new member placed after an
    ''' explicit value must not collide with an existing one.
    ''' </summary>
    Public Enum TableCellSettings
        tcIndent
        tcRows
        tcCols
        tcInsertRow
        tcInsertCol
        tcDeleteRow
        tcDeleteCol
        tcRowHeight
        tcRowBorder
        tcRowData
        tcRowSource
        tcRowKeepWithNext
        tcRowIsSubHeader
        tcRowSpaceBefore = 34
        tcRowSpaceAfter
        tcRowBorderAbove
        tcRowBorderBelow
        tcRowBorderColor
        tcRowNewPage
        tcRowKeepTogether
        tcColWidth = 13
        tcColBorder
        tcColData
        tcColSource
        tcColAlign = 31
        tcColNoWrap
        tcColSkipRepeats
        tcColBorderLeft = 43
        tcColBorderRight
        tcColBorderColor
        tcColSpan = 17
        tcText = 18
        tcAlign = 19
        tcBackColor = 20
        tcForeColor = 21
        tcFont = 22
        tcFontName = 23
        tcFontSize = 24
        tcFontBold = 25
        tcFontItalic = 26
        tcFontUnderline = 27
        tcFontStrikethru = 28
        tcPicture = 29
        tcPictureAlign = 30
        tcRowSpan = 41
        tcVertical
    End Enum
    Public Enum TableBorderSettings
        tbNone
        tbBottom
        tbTop
        tbTopBottom
        tbBox
        tbColumns
        tbColTopBottom
        tbAll
        tbBoxRows
        tbBoxColumns
        tbBelowHeader
    End Enum
    ''' <summary>
    ''' Like AlignSettings, the first nine members form a three-by-three grid. Members 9 to 11 add
    ''' justified text for top, bottom and middle.
    ''' </summary>
    Public Enum TextAlignSettings
        taLeftTop
        taCenterTop
        taRightTop
        taLeftBottom
        taCenterBottom
        taRightBottom
        taLeftMiddle
        taCenterMiddle
        taRightMiddle
        taJustTop
        taJustBottom
        taJustMiddle
    End Enum
#End Region
#Region "Draw Line coordinates"
    ''' <summary>
    ''' Only stores the value; setting it draws or refreshes nothing. It is hidden from the designer
    ''' and from designer serialization, so it is never written into form code.
    ''' </summary>
    <DefaultValue(0), Browsable(False)> _
    <Description("Returns or sets the top coordinate of the rectangle used with the Draw property.")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <PropName("Y1")> Public Property Y1() As Double
        Get
            Return m_y1
        End Get
        Set(ByVal Value As Double)
            m_y1 = Value
        End Set
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <Description("Returns or sets the right coordinate of the rectangle used with the Draw property.")> _
    <DefaultValue(0)> _
    <PropName("X2")> Public Property X2() As Double
        Get
            Return m_x2
        End Get
        Set(ByVal Value As Double)
            m_x2 = Value
        End Set
    End Property
    <PropName("Y2")> _
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    <DefaultValue(0), Description("Returns or sets the bottom coordinate of the rectangle used with the Draw property.")> _
    Public Property Y2() As Double
        Get
            Return m_y2
        End Get
        Set(ByVal Value As Double)
            m_y2 = Value
        End Set
    End Property
#End Region
    <Description("Returns or sets the preview scale: set to a percentage, or zero to fill the control.")> _
    <Category("Zoom")> _
    <PropName("Zoom")> _
    <Browsable(True)> Public Property Zoom() As Double
        Get
            ' Reads the pane's live value, so it also reflects zoom changes made by the user in
            ' the preview.
            Return Me.DocPreview.PreviewPane.ZoomPercent
        End Get
        Set(ByVal Value As Double)
            Me.DocPreview.PreviewPane.ZoomPercent = Value
        End Set
    End Property
    <DefaultValue(400)> _
    <Category("Zoom")> _
    <Browsable(True), Description("Returns or sets the maximum valid zoom factor.")> _
    <PropName("ZoomMax")> Public Property ZoomMax() As Integer
        Get
            ' No backing field is kept here. DefaultValue(400) only controls the designer's reset
            ' and serialization and does not set the pane's starting value. The same holds for
            ' ZoomMin's DefaultValue(10).
            Return Me.DocPreview.PreviewPane.MaxZoomFactor
        End Get
        Set(ByVal Value As Integer)
            Me.DocPreview.PreviewPane.MaxZoomFactor = Value
        End Set
    End Property
    <DefaultValue(10)> _
    <Category("Zoom")> _
    <Browsable(True), Description("Returns or sets the minimum valid zoom factor.")> _
    <PropName("ZoomMin")> Public Property ZoomMin() As Integer
        Get
            Return Me.DocPreview.PreviewPane.MinZoomFactor
        End Get
        Set(ByVal Value As Integer)
            Me.DocPreview.PreviewPane.MinZoomFactor = Value
        End Set
    End Property
    <DefaultValue(ZoomModeSettings.zmPageWidth)> _
    <Description("Sets or returns the zoom mode (explicit percentage or one of the automatic settings).")> _
    <Category("Zoom")> _
    <PropName("ZoomMode")> <Browsable(True)> _
    Public Property ZoomMode() As ZoomModeSettings
        Get
            ' The mapping loses detail: ActualSize and Percentage both come back as zmPercentage,
            ' and FitThumbnail and Thumbnail both come back as zmThumbnail. Any pane mode not
            ' listed here falls through and returns the default value 0, which is zmPercentage.
            Select Case DocPreview.PreviewPane.ZoomMode
                Case C1.Win.C1PrintPreview.ZoomModeEnum.Percentage
                    Return ZoomModeSettings.zmPercentage
                Case C1.Win.C1PrintPreview.ZoomModeEnum.ActualSize
                    Return ZoomModeSettings.zmPercentage
                Case C1.Win.C1PrintPreview.ZoomModeEnum.Thumbnail
                    Return ZoomModeSettings.zmThumbnail
                Case C1.Win.C1PrintPreview.ZoomModeEnum.WholePage
                    Return ZoomModeSettings.zmWholePage
                Case C1.Win.C1PrintPreview.ZoomModeEnum.FitThumbnail
                    Return ZoomModeSettings.zmThumbnail
                Case C1.Win.C1PrintPreview.ZoomModeEnum.PageWidth
                    Return ZoomModeSettings.zmPageWidth
                Case C1.Win.C1PrintPreview.ZoomModeEnum.TwoPages
                    Return ZoomModeSettings.zmTwoPages
            End Select
        End Get
        Set(ByVal Value As ZoomModeSettings)
            ' Both zmPercentage and zmStretch become ActualSize. So after setting zmStretch,
            ' ZoomMode reads back as zmPercentage. A value with no case, such as an undefined
            ' number, leaves the pane unchanged.
            Select Case Value
                Case ZoomModeSettings.zmPageWidth
                    DocPreview.PreviewPane.ZoomMode = C1.Win.C1PrintPreview.ZoomModeEnum.PageWidth
                Case ZoomModeSettings.zmPercentage
                    DocPreview.PreviewPane.ZoomMode = C1.Win.C1PrintPreview.ZoomModeEnum.ActualSize
                Case ZoomModeSettings.zmStretch
                    DocPreview.PreviewPane.ZoomMode = C1.Win.C1PrintPreview.ZoomModeEnum.ActualSize
                Case ZoomModeSettings.zmThumbnail
                    DocPreview.PreviewPane.ZoomMode = C1.Win.C1PrintPreview.ZoomModeEnum.Thumbnail
                Case ZoomModeSettings.zmTwoPages
                    DocPreview.PreviewPane.ZoomMode = C1.Win.C1PrintPreview.ZoomModeEnum.TwoPages
                Case ZoomModeSettings.zmWholePage
                    DocPreview.PreviewPane.ZoomMode = C1.Win.C1PrintPreview.ZoomModeEnum.WholePage
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Backs the ZoomStep getter, so reading ZoomStep returns the last value stored here, not what
    ''' the pane holds.
    ''' </summary>
    Friend m_zoomstep As Integer
    <Browsable(True), Description("Returns or sets the step for zooming with the mouse.")> _
    <PropName("ZoomStep")> <DefaultValue(25)> _
    <Category("Zoom")> Public Property ZoomStep() As Integer
        Get
            Return m_zoomstep
        End Get
        Set(ByVal Value As Integer)
            m_zoomstep = Value
            ' Only element 0 of the pane's ZoomSteps array is overwritten; any other steps in that
            ' array stay as they are.
            DocPreview.PreviewPane.ZoomSteps.SetValue(Value, 0)
        End Set
    End Property
    ''' <summary>
    ''' The values run from 0 to 5 in declared order. ZoomMode's DefaultValue of zmPageWidth is
    ''' therefore 4.
    ''' </summary>
    Public Enum ZoomModeSettings
        zmPercentage
        zmThumbnail
        zmTwoPages
        zmWholePage
        zmPageWidth
        zmStretch
    End Enum
#End Region

#Region " Member Properties "

#Region " Uncommon "

#Region "EMF Export"
#End Region

#Region "HTML export"

#End Region

#Region "PDF export"
#End Region
#Region "WMF  export"
#End Region

#End Region

#Region " Common "

#End Region

#End Region

#Region " Events "
    ''' <summary>
    ''' The brackets around Of let the keyword serve as a parameter name.
    ''' </summary>
    Public Delegate Sub SavingDocEventHandler(ByVal Page As Integer, ByVal [Of] As Integer, ByVal Cancel As Boolean)


    Public Delegate Sub LoadingDocEventHandler()


    Public Delegate Sub LayoutThumbnailsEventHandler()
    ''' <summary>
    ''' Row and Col are Long, while CurrentTableRO_CellRendered computes them as Integer. They are
    ''' widened when the event is raised.
    ''' </summary>
    Public Delegate Sub AfterTableCellEventHandler(ByVal Row As Long, ByVal Col As Long, ByVal Left As Double, ByVal Top As Double, ByVal Right As Double, ByVal Bottom As Double, ByVal Text As String, ByVal KeepFiring As Boolean)
    Public Delegate Sub BeforeTableCellEventHandler(ByVal Row As Long, ByVal Col As Long, ByVal Text As String, ByVal KeepFiring As Boolean)
    Public Delegate Sub AfterFooterEventHandler()

    Public Delegate Sub AfterHeaderEventHandler()
    Public Delegate Sub BeforeFooterEventHandler()
    Public Delegate Sub BeforeHeaderEventHandler()
    ''' <summary>
    ''' NewPage receives the preview's page index, passed on unchanged by DocPreview_PageChanged.
    ''' </summary>
    Public Delegate Sub BeforeUserPageEventHandler(ByVal NewPage As Integer)
    Public Delegate Sub AfterUserPageEventHandler()
    Public Delegate Sub BeforeUserScrollEventHandler(ByVal Cancel As Boolean)
    Public Delegate Sub AfterUserScrollEventHandler()
    Public Delegate Sub BeforeUserZoomEventHandler(ByVal NewZoom As Integer)
    Public Delegate Sub AfterUserZoomEventHandler()
    Public Delegate Sub OnEndDocEventHandler()
    Public Delegate Sub OnEndPageEventHandler()
    Public Delegate Sub OnErrorEventHandler()
    Public Delegate Sub OnNewColumnEventHandler()
    Public Delegate Sub OnNewLineEventHandler()
    Public Delegate Sub OnNewPageEventHandler()

    Public Delegate Sub OnStartDocEventHandler()
    Public Delegate Sub ResetDCEventHandler()
    ''' <summary>
    ''' ReadyState is a Long, not ReadyStateSettings. A handler compares it against that enum's
    ''' values, which run from 0 (vpstEmpty) to 5 (vpstPrinting).
    ''' </summary>
    Public Delegate Sub ReadyStateChangeEventHandler(ByVal ReadyState As Long)
#End Region

#End Region

End Class
