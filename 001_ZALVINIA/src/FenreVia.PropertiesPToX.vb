' Exposes the document-facing properties of the FenreVia control as thin translations between the
' control's own enums and units and the C1 print document held in Doc, plus the DocPreview preview
' control. Getters map System.Drawing.Printing kinds (paper source, paper kind, printer
' resolution) onto the control's enum values. Setters search the current printer's collections for
' a matching entry before assigning it. Paragraph, Text, Picture, Polygon, Polyline and Table
' render as soon as they are assigned. Picture takes its size from the X1..X2 and Y1..Y2
' rectangle, so those must be set first. Option Strict Off lets Object parameters such as Page be
' compared with 0 and converted implicitly.
Option Strict Off
Option Explicit On 
Imports C1.C1PrintDocument
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Printing

#If Not COMPCAP Then
#End If

Partial Public Class FenreVia
    Inherits System.Windows.Forms.UserControl

    '-----------------------------------------------------------------------------
    ' Member Variables
    '------------------------------------------------------------------------------

    Friend m_PicRO As RenderImage ' Picture rendering object
    ''' <summary>
    ''' Backing store for PenStyle; nothing in these properties copies it into Doc.Style.
    ''' </summary>
    Friend m_PenStyle As PenSettings
    ''' <summary>
    ''' Returned as-is by the read-only Styles property.
    ''' </summary>
    Friend m_styles As FenreViaStyles


#Region " Document Properties "

    <PropName("PaperBin"), _
     Description("Returns or sets the paper bin to use."), _
     Browsable(False)> _
    Public Property PaperBin() As PaperBinSettings
        Get
            Dim bin As PaperBinSettings
            ' A paper source kind not listed below leaves bin at the enum's default value, which
            ' is then returned.
            Select Case Doc.PageSettings.PaperSource.Kind
                Case PaperSourceKind.AutomaticFeed
                    bin = PaperBinSettings.binAuto
                Case PaperSourceKind.Cassette
                    bin = PaperBinSettings.binCassette
                Case PaperSourceKind.Custom
                    bin = PaperBinSettings.binUser
                Case PaperSourceKind.ManualFeed
                    ' Both ManualFeed and Manual are distinct kinds here: ManualFeed maps to
                    ' binEnvManual, Manual to binManual.
                    bin = PaperBinSettings.binEnvManual
                Case PaperSourceKind.FormSource
                    bin = PaperBinSettings.binFormSource
                Case PaperSourceKind.LargeCapacity
                    bin = PaperBinSettings.binLargeCapacity
                Case PaperSourceKind.LargeFormat
                    bin = PaperBinSettings.binLargeFmt
                Case PaperSourceKind.Lower
                    bin = PaperBinSettings.binLower
                Case PaperSourceKind.Manual
                    bin = PaperBinSettings.binManual
                Case PaperSourceKind.Middle
                    bin = PaperBinSettings.binMiddle
                Case PaperSourceKind.SmallFormat
                    bin = PaperBinSettings.binSmallFmt
                Case PaperSourceKind.TractorFeed
                    bin = PaperBinSettings.binTractor
                Case PaperSourceKind.Upper
                    bin = PaperBinSettings.binUpper
            End Select
            Return bin
        End Get
        Set(ByVal Value As PaperBinSettings)
            ' A bin the current printer does not offer is ignored silently, unlike PaperSize,
            ' which throws.
            If Not PaperBins(Value) Then Exit Property
            ' IndexOfPaperBin gives the position in the printer's PaperSources, so the PaperSource
            ' object assigned is the printer's own entry.
            Doc.PageSettings.PaperSource = Doc.PageSettings.PrinterSettings.PaperSources(IndexOfPaperBin(Value))
        End Set
    End Property

    Public ReadOnly Property PaperBins(ByVal PaperBin As PaperBinSettings) As Boolean
        Get
            ' True exactly when IndexOfPaperBin finds the bin, a negative index meaning the
            ' printer has no such source.
            Return IndexOfPaperBin(PaperBin) >= 0
        End Get
    End Property

    <Browsable(False), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     PropName("PaperHeight"), _
     Description("Returns or sets the height of a custom paper size, in twips.")> _
    Public Property PaperHeight() As Single
        Get
            ' PaperSize.Height is in hundredths of an inch; ConvHInDoc converts it and Val parses
            ' its text back into a number.
            Return Val(ConvHInDoc(Doc.PageSettings.PaperSize.Height))
        End Get
        Set(ByVal Value As Single)
            ' Height can be changed only while the custom (pprUser) size is selected; for any
            ' other size the assignment is dropped.
            If PaperSize = PaperSizeSettings.pprUser Then Doc.PageSettings.PaperSize.Height = CInt(ConvDocHIn(CStr(Value)))
        End Set
    End Property

    <PropName("PaperSize"), _
     Description("Returns whether a given page size is available on the current printer."), _
     Browsable(False)> _
    Public Property PaperSize() As PaperSizeSettings
        Get
            ' A paper kind not listed below falls out of the Select, and the getter returns the
            ' enum's default value.
            Select Case Doc.PageSettings.PaperSize.Kind
                Case PaperKind.Ledger
                    Return PaperSizeSettings.pprLedger
                Case PaperKind.Letter
                    Return PaperSizeSettings.pprLetter
                Case PaperKind.LetterSmall
                    Return PaperSizeSettings.pprLetterSmall
                Case PaperKind.Tabloid
                    Return PaperSizeSettings.pprTabloid
                Case PaperKind.Legal
                    Return PaperSizeSettings.pprLegal
                Case PaperKind.Statement
                    Return PaperSizeSettings.pprStatement
                Case PaperKind.Executive
                    Return PaperSizeSettings.pprExecutive
                Case PaperKind.A3
                    Return PaperSizeSettings.pprA3
                Case PaperKind.A4
                    Return PaperSizeSettings.pprA4
                Case PaperKind.A4Small
                    Return PaperSizeSettings.pprA4Small
                Case PaperKind.A5
                    Return PaperSizeSettings.pprA5
                Case PaperKind.B4
                    Return PaperSizeSettings.pprB4
                Case PaperKind.B5
                    Return PaperSizeSettings.pprB5
                Case PaperKind.Folio
                    Return PaperSizeSettings.pprFolio
                Case PaperKind.Quarto
                    Return PaperSizeSettings.pprQuarto
                Case PaperKind.Standard10x14
                    Return PaperSizeSettings.ppr10x14
                Case PaperKind.Standard11x17
                    Return PaperSizeSettings.ppr11x17
                Case PaperKind.Note
                    Return PaperSizeSettings.pprNote
                Case PaperKind.Number9Envelope
                    Return PaperSizeSettings.pprEnv9
                Case PaperKind.Number10Envelope
                    Return PaperSizeSettings.pprEnv10
                Case PaperKind.Number11Envelope
                    Return PaperSizeSettings.pprEnv11
                Case PaperKind.Number12Envelope
                    Return PaperSizeSettings.pprEnv12
                Case PaperKind.Number14Envelope
                    Return PaperSizeSettings.pprEnv14
                Case PaperKind.CSheet
                    Return PaperSizeSettings.pprCSheet
                Case PaperKind.DSheet
                    Return PaperSizeSettings.pprDSheet
                Case PaperKind.ESheet
                    Return PaperSizeSettings.pprESheet
                Case PaperKind.DLEnvelope
                    Return PaperSizeSettings.pprEnvDL
                Case PaperKind.C5Envelope
                    Return PaperSizeSettings.pprEnvC5
                Case PaperKind.C3Envelope
                    Return PaperSizeSettings.pprEnvC3
                Case PaperKind.C4Envelope
                    Return PaperSizeSettings.pprEnvC4
                Case PaperKind.C6Envelope
                    Return PaperSizeSettings.pprEnvC6
                Case PaperKind.C65Envelope
                    Return PaperSizeSettings.pprEnvC65
                Case PaperKind.B4Envelope
                    Return PaperSizeSettings.pprEnvB4
                Case PaperKind.B5Envelope
                    Return PaperSizeSettings.pprEnvB5
                Case PaperKind.B6Envelope
                    Return PaperSizeSettings.pprEnvB6
                Case PaperKind.ItalyEnvelope
                    Return PaperSizeSettings.pprEnvItaly
                Case PaperKind.MonarchEnvelope
                    Return PaperSizeSettings.pprEnvMonarch
                Case PaperKind.PersonalEnvelope
                    Return PaperSizeSettings.pprEnvPersonal
                Case PaperKind.USStandardFanfold
                    Return PaperSizeSettings.pprFanfoldUS
                Case PaperKind.GermanStandardFanfold
                    Return PaperSizeSettings.pprFanfoldStdGerman
                Case PaperKind.GermanLegalFanfold
                    Return PaperSizeSettings.pprFanfoldLglGerman
                Case PaperKind.Custom
                    Return PaperSizeSettings.pprUser
            End Select
        End Get
        Set(ByVal Value As PaperSizeSettings)
            ' Fails loudly: a size missing from the current printer's PaperSizes raises
            ' ArgumentOutOfRangeException and leaves the page size unchanged.
            If Not PaperSizes(Value) Then Throw New ArgumentOutOfRangeException("Not supported paper size")
            ' Assigns the printer's own PaperSize entry found by IndexOfPaperSize, not a newly
            ' built size.
            Doc.PageSettings.PaperSize = Doc.PageSettings.PrinterSettings.PaperSizes(IndexOfPaperSize(Value))
        End Set
    End Property

    Public ReadOnly Property PaperSizes(ByVal PaperSize As PaperSizeSettings) As Boolean
        Get
            ' Availability is judged against the current printer only, so the answer can change
            ' when the printer changes.
            Return IndexOfPaperSize(PaperSize) >= 0
        End Get
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     PropName("PaperWidth"), _
     Browsable(False), _
     Description("Returns or sets the width of a custom paper size, in twips.")> _
    Public Property PaperWidth() As Single
        Get
            ' Same conversion as PaperHeight: hundredths of an inch through ConvHInDoc, then
            ' parsed with Val.
            Return Val(ConvHInDoc(Doc.PageSettings.PaperSize.Width))
        End Get
        Set(ByVal Value As Single)
            ' Ignored unless the custom (pprUser) size is selected.
            If PaperSize = PaperSizeSettings.pprUser Then Doc.PageSettings.PaperSize.Width = CInt(ConvDocHIn(CStr(Value)))
        End Set
    End Property

    <PropName("Paragraph"), _
     Description("Renders a paragraph on the page at the current cursor position."), _
     Browsable(False)> _
    Public WriteOnly Property Paragraph() As String
        Set(ByVal Value As String)
            ' CheckOpenState runs before anything is rendered.
            CheckOpenState()
            ' VB string comparison treats Nothing as "", so both Nothing and an empty string take
            ' the Else branch.
            If Value > "" Then
                ' Renders a text block in the current Doc.Style; RefreshCoords receives the result
                ' with False.
                RefreshCoords(Doc.RenderBlockText(Value, Doc.Style), False)
            Else
                ' An empty paragraph still takes up room: the block is given the height of the
                ' sample text "Test", measured with m_CurStyle.
                RefreshCoords(Doc.RenderBlockText(Value, Nothing, TextHeight("Test"), Doc.Style), False)
            End If
        End Set
    End Property

    <Description("Returns or sets the color of the pen used to outline graphical objects."), _
     Browsable(True), _
     DefaultValue(35), _
     Category("GDI"), _
     PropName("PenColor")> _
    Public Property PenColor() As Color
        Get
            ' The pen colour is the shape line colour of Doc.Style, so changing it affects later
            ' shapes rendered with that style.
            Return Doc.Style.ShapeLine.Color
        End Get
        Set(ByVal Value As Color)
            Doc.Style.ShapeLine.Color = Value
        End Set
    End Property

    <Browsable(True), _
     DefaultValue(0), _
     PropName("PenStyle"), _
     Description("Returns or sets the style of the pen used to outline graphical objects."), _
     Category("GDI")> _
    Public Property PenStyle() As PenSettings
        Get
            ' Returns whatever was last assigned; the value is not read back from the document.
            Return m_PenStyle
        End Get
        Set(ByVal Value As PenSettings)
            m_PenStyle = Value
        End Set
    End Property

    <Category("GDI"), _
     Description("Returns or sets the width of the pen used to outline graphical objects."), _
     PropName("PenWidth"), _
     DefaultValue(1), _
     Browsable(True), _
     TypeConverter(GetType(C1ObjectConverter))> _
    Public Property PenWidth() As Object
        Get
            ' The width is stored in points on Doc.Style.ShapeLine; PtToUnit turns it back into
            ' the control's unit value.
            Return PtToUnit(Doc.Style.ShapeLine.WidthPt).UnitValue
        End Get
        Set(ByVal Value As Object)
            ' UnitToPt accepts any object the C1ObjectConverter allows, such as a number or unit
            ' string, and gives points.
            Dim pt As Single = UnitToPt(Value)
            ' Zero or negative widths are ignored and the previous width stays; e.g. setting 0
            ' keeps a 1pt line at 1pt.
            If pt > 0 Then Doc.Style.ShapeLine.WidthPt = pt
        End Set
    End Property

    <Description("Returns or sets whether to use the physical size of the page or on its printable area."), _
     PropName("PhysicalPage"), _
     Browsable(True), _
     Category("Layout")> _
    Public ReadOnly Property PhysicalPage() As Boolean
        Get
            ' Always True; being read-only, it cannot be switched.
            Return True
        End Get
    End Property

    <PropName("Picture"), _
     Description("Returns a picture of the current preview page or sets a picture to be displayed on the page."), _
     Browsable(False)> _
    Public Property Picture() As Image
        Get
            ' Gives the image last assigned, or Nothing after it was cleared.
            Return m_PicRO.Image
        End Get
        Set(ByVal Value As Image)
            ' Assigning Nothing only clears the stored image; nothing is rendered in that case.
            If Not Value Is Nothing Then
                m_PicRO.Image = Value
                ' The picture is stretched to the current rectangle; e.g. X1=100, X2=1540 gives a
                ' width of 1440.
                m_PicRO.Height = Y2 - Y1
                m_PicRO.Width = X2 - X1
                ' CheckOpenState runs after sizing and before the direct render at (X1, Y1).
                CheckOpenState()
                ' RenderDirect places the picture at fixed coordinates, and RefreshCoords is not
                ' called afterwards.
                Doc.RenderDirect(X1, Y1, m_PicRO)
            Else
                m_PicRO.Image = Nothing
            End If
        End Set
    End Property

    <PropName("Polygon"), _
     Browsable(False), _
     Description("Draws a polygon defined by a string of X,Y coordinates.")> _
    Public WriteOnly Property Polygon() As String
        Set(ByVal Value As String)
            ' GetCoordFromString parses the X,Y list; a string that gives no points draws nothing
            ' and raises no error.
            Dim points As UnitPointCollection = GetCoordFromString(Value)
            If points.Count > 0 Then
                Dim poly As New RenderPolygon(Doc)
                ' The parsed points are copied into the polygon's own collection before it is
                ' rendered as a block.
                poly.Points.AssignFrom(points)
                Doc.RenderBlock(poly)
            End If
        End Set
    End Property

    <Browsable(False), _
     PropName("Polyline"), _
     Description("Draws a polyline defined by a string of X,Y coordinates.")> _
    Public WriteOnly Property Polyline() As String
        Set(ByVal Value As String)
            ' As with Polygon, an empty point list draws nothing.
            Dim points As UnitPointCollection = GetCoordFromString(Value)
            If points.Count > 0 Then
                Dim line As New RenderPolyline(Doc)
                ' Same path as Polygon but with a RenderPolyline, which the library renders as an
                ' open line.
                line.Points.AssignFrom(points)
                Doc.RenderBlock(line)
            End If
        End Set
    End Property

    <PropName("Preview"), _
     Category("Behavior"), _
     Browsable(True), _
     Description("Returns or sets whether output saved for previewing or sent directly to the printer."), _
     DefaultValue(True)> _
    Public Property Preview() As Boolean
        Get
            ' Preview mode is the visibility of the DocPreview control.
            Return DocPreview.Visible
        End Get
        Set(ByVal Value As Boolean)
            ' Only DocPreview.Visible is toggled here; nothing in this setter sends output to the
            ' printer.
            DocPreview.Visible = Value
        End Set
    End Property

    '------------------------------------------------------------------------------
    ' Get current page number (counting first as 1)
    '
    <Browsable(False), _
     Description("Returns or sets the current preview page (first page is 1)."), _
     DefaultValue(1), _
     PropName("PreviewPage")> _
    Public Property PreviewPage() As Integer
        Get
            ' StartPage is the first page shown by the preview pane; the description treats it as
            ' one-based.
            Return DocPreview.StartPage
        End Get

        Set(ByVal Value As Integer)
            ' Passed straight to DocPreview without range checks.
            DocPreview.StartPage = Value
        End Set
    End Property


    <Browsable(False), _
     PropName("PreviewPages"), _
     Description("Returns the number of pages displayed in the preview area.")> _
    Public ReadOnly Property PreviewPages() As Integer
        Get
            ' With no pages the answer is 0 whatever the pane layout.
            If DocPreview.PageCount = 0 Then Return 0
            ' The pane shows Rows × Cols pages at most; e.g. a 2×2 layout allows 4.
            Dim i As Integer = DocPreview.PreviewPane.Rows * DocPreview.PreviewPane.Cols
            ' Capped by the pages left from StartPage; e.g. PageCount 10, StartPage 9 gives 10 − 9
            ' + 1 = 2, so the 2×2 pane reports 2.
            i = Math.Min(i, DocPreview.PageCount - DocPreview.StartPage + 1)
            Return i
        End Get
    End Property

    <Description("Returns or sets the print quality."), _
     Browsable(False), _
     PropName("PrintQuality")> _
    Public Property PrintQuality() As PrintQualitySettings
        Get
            Dim quality As PrintQualitySettings
            ' A resolution kind not listed leaves quality at the enum's default value.
            Select Case Doc.PageSettings.PrinterResolution.Kind
                ' Custom resolutions map to Other; Other maps back to Custom in the setter.
                Case PrinterResolutionKind.Custom
                    quality = PrintQualitySettings.Other
                Case PrinterResolutionKind.Draft
                    quality = PrintQualitySettings.pqDraft
                Case PrinterResolutionKind.High
                    quality = PrintQualitySettings.pqHigh
                Case PrinterResolutionKind.Low
                    quality = PrintQualitySettings.pqLow
                Case PrinterResolutionKind.Medium
                    quality = PrintQualitySettings.pqMedium
            End Select
            Return quality
        End Get
        Set(ByVal Value As PrintQualitySettings)
            Dim res As PrinterResolution
            ' Takes the first resolution of the requested kind in the printer's list; if none
            ' matches, the current resolution is kept.
            For Each res In Doc.PageSettings.PrinterSettings.PrinterResolutions
                Select Case Value
                    Case PrintQualitySettings.pqDraft
                        If res.Kind = PrinterResolutionKind.Draft Then
                            Doc.PageSettings.PrinterResolution = res
                            Exit For
                        End If
                    Case PrintQualitySettings.pqHigh
                        If res.Kind = PrinterResolutionKind.High Then
                            Doc.PageSettings.PrinterResolution = res
                            Exit For
                        End If
                    Case PrintQualitySettings.pqLow
                        If res.Kind = PrinterResolutionKind.Low Then
                            Doc.PageSettings.PrinterResolution = res
                            Exit For
                        End If
                    Case PrintQualitySettings.pqMedium
                        If res.Kind = PrinterResolutionKind.Medium Then
                            Doc.PageSettings.PrinterResolution = res
                            Exit For
                        End If
                    Case PrintQualitySettings.Other
                        If res.Kind = PrinterResolutionKind.Custom Then
                            Doc.PageSettings.PrinterResolution = res
                            Exit For
                        End If
                End Select
            Next
        End Set
    End Property

    <PropName("ReadyState"), _
     Browsable(False), _
     Description("Returns the current state of the control.")> _
    Public ReadOnly Property ReadyState() As ReadyStateSettings
        Get
            ' m_ReadyState is exposed read-only.
            Return m_ReadyState
        End Get
    End Property

    <Browsable(False), _
     Description("Returns a string containing the first tag found on a region of the current document."), _
     PropName("RetrieveTag")> _
    Default Public ReadOnly Property RetrieveTag(ByVal Left As Object, ByVal Top As Object, Optional ByVal Right As Object = 0, Optional ByVal Bottom As Object = 0, Optional ByVal Page As Object = 0, Optional ByVal ClientCoords As Boolean = False) As String
        Get
            Dim entries As ArrayList
            Dim i, pg, firstPage, lastPage As Integer
            ' A Page of 0 searches every page, 1 to PageCount; any other value searches just that
            ' one-based page.
            If Page = 0 Then
                firstPage = 1
                lastPage = DocPreview.PageCount
            Else
                firstPage = CInt(Page)
                lastPage = CInt(Page)
            End If
            ' Leaving Right or Bottom at 0 makes the region collapse to the Left or Top
            ' coordinate.
            If Right = 0 Then Right = Left
            If Bottom = 0 Then Bottom = Top
            Dim entry As C1.C1PrintDocument.Util.OutlineEntry
            ' The region is built from edges (left, top, right, bottom), not from a position and
            ' size.
            Dim area As RectangleF = RectangleF.FromLTRB(CSng(Left), CSng(Top), CSng(Right), CSng(Bottom))
            For pg = firstPage To lastPage
                ' Preview pages are zero-based, hence pg − 1 both for the page and for the index
                ' passed along.
                entries = C1.Win.C1PrintPreview.C1PrintPreview.FetchOutlineEntries(DocPreview.Pages(pg - 1), pg - 1)
                For i = 0 To entries.Count - 1
                    entry = CType(entries(i), C1.C1PrintDocument.Util.OutlineEntry)
                    ' The whole of an entry's PageArea must lie inside the region; partial overlap
                    ' does not count. The first match in page and fetch order wins.
                    If area.Contains(entry.PageArea) Then Return entry.Text
                Next
            Next
            ' An empty string means no tag fell inside the region on any searched page.
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Returns the texts whose areas meet the region on a page (one-based; 0 is the preview page),
    ''' one a line, from the top of the page down.
    ''' </summary>
    Public ReadOnly Property RetrieveText(ByVal Left As Object, ByVal Top As Object, ByVal Right As Object, ByVal Bottom As Object, Optional ByVal Page As Integer = 0) As String
        Get
            ' Page 0 means the page currently shown in the preview (PreviewPage).
            If Page = 0 Then Page = PreviewPage
            Dim area As RectangleF = RectangleF.FromLTRB(CSng(Left), CSng(Top), CSng(Right), CSng(Bottom))
            Dim texts As New List(Of String)
            Dim areas As New List(Of RectangleF)
            Dim i As Integer
            ' Doc.PageTexts is zero-based by page; each pair holds a text and its area on that
            ' page.
            For Each t As KeyValuePair(Of String, RectangleF) In Doc.PageTexts(Page - 1)
                ' Unlike RetrieveTag, any overlap with the region is enough to include a text.
                If t.Value.IntersectsWith(area) Then
                    ' insert after the texts above it and those left of it on its line
                    i = areas.Count
                    ' Insertion sort by top, then by left. Example: existing tops 100 (left 300)
                    ' and 200; a new text at top 100, left 50 moves past 200 and past left 300, so
                    ' it is inserted at index 0. Equal top and left keep arrival order.
                    Do While i > 0 AndAlso (areas(i - 1).Top > t.Value.Top OrElse (areas(i - 1).Top = t.Value.Top AndAlso areas(i - 1).Left > t.Value.Left))
                        i = i - 1
                    Loop
                    ' texts and areas are inserted at the same index so they stay paired.
                    texts.Insert(i, t.Key)
                    areas.Insert(i, t.Value)
                End If
            Next
            ' Lines are joined with CRLF; no matching text gives an empty string.
            Return String.Join(vbCrLf, texts.ToArray())
        End Get
    End Property

    <Category("Layout"), _
     DefaultValue("0tw"), _
     PropName("SpaceBefore"), _
     Browsable(True), _
     Description("Returns or sets the vertical distance before each paragraph, in twips."), _
     TypeConverter(GetType(C1ObjectConverter))> _
    Public Property SpaceBefore() As Object
        Get
            ' Reads back the top spacing of Doc.Style as its unit value.
            Return Doc.Style.Spacing.TopUnit.UnitValue
        End Get
        Set(ByVal Value As Object)
            ' The value is passed as a string, so forms such as "0tw" set both amount and unit.
            Doc.Style.Spacing.TopUnit.UnitValue = CStr(Value)
        End Set
    End Property

    <PropName("SpaceAfter"), _
     Browsable(True), _
     DefaultValue("0tw"), _
     TypeConverter(GetType(C1ObjectConverter)), _
     Category("Layout"), _
     Description("Returns or sets the vertical distance after each paragraph, in twips.")> _
    Public Property SpaceAfter() As Object
        Get
            ' The bottom spacing is handled like SpaceBefore.
            Return Doc.Style.Spacing.BottomUnit.UnitValue
        End Get
        Set(ByVal Value As Object)
            ' Converted with CStr just as in SpaceBefore.
            Doc.Style.Spacing.BottomUnit.UnitValue = CStr(Value)
        End Set
    End Property

    <Description("Returns a collection of styles that can be applied to the document."), _
     Browsable(False), _
     PropName("Styles")> _
    Public ReadOnly Property Styles() As FenreViaStyles
        Get
            ' Always the m_styles instance.
            Return m_styles
        End Get
    End Property

    <PropName("Table"), _
     Description("Renders a table on the page."), _
     Browsable(False)> _
    Public WriteOnly Property Table() As String
        Set(ByVal Value As String)
            ' Splits at the first m_TableSepRow: the text before it goes first to
            ' AddTableInternal, and the text from one character after its position goes third.
            Dim pos As Integer = Value.IndexOf(m_TableSepRow)
            ' pos > 0 demands a non-empty first part; a separator at position 0, or none at all,
            ' raises ArgumentException.
            If pos > 0 Then
                ' Both colour arguments receive the current Doc.Style.BackColor.
                AddTableInternal(Value.Substring(0, pos), "", Value.Substring(pos + 1), Doc.Style.BackColor, Doc.Style.BackColor, False)
            Else
                Throw New ArgumentException
            End If
        End Set
    End Property

    <Browsable(False), _
     Description("Renders a string on the page at the current cursor position."), _
     PropName("Text")> _
    Public Shadows WriteOnly Property Text() As String
        Set(ByVal Value As String)
            ' Like Paragraph, the document state is checked before rendering.
            CheckOpenState()
            ' Renders inline text in Doc.Style at the cursor rather than a block, then passes the
            ' result to RefreshCoords with False.
            RefreshCoords(Doc.RenderInlineText(Value, Doc.Style), False)
        End Set
    End Property

    <Description("Returns or sets the alignment of printed paragraphs, textboxes, and tables."), _
     Browsable(False), _
     PropName("TextAlign")> _
    Public Property TextAlign() As TextAlignSettings
        Get
            ' The control's single alignment value combines the horizontal and vertical alignments
            ' of Doc.Style.
            Return TextAlignFromC1Doc(Doc.Style.TextAlignHorz, Doc.Style.TextAlignVert)
        End Get
        Set(ByVal Value As TextAlignSettings)
            Dim horz As AlignHorzEnum
            Dim vert As AlignVertEnum
            ' TextAlignToC1Doc splits the value into horz and vert through its ByRef arguments,
            ' and both are written back.
            TextAlignToC1Doc(Value, horz, vert)
            Doc.Style.TextAlignHorz = horz
            Doc.Style.TextAlignVert = vert
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     Description("Returns or sets the text angle, in tenths of degree."), _
     PropName("TextAngle"), _
     Browsable(False)> _
    Public Property TextAngle() As Integer
        Get
            ' Always 0; the setter below discards the value.
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    <PropName("TextColor"), _
     Category("GDI"), _
     Browsable(True), _
     Description("Returns or sets the color used to print text.")> _
    Public Property TextColor() As Color
        Get
            ' Text colour lives on Doc.Style, so it applies to text rendered after the change.
            Return Doc.Style.TextColor
        End Get
        Set(ByVal Value As Color)
            Doc.Style.TextColor = Value
        End Set
    End Property

    <Browsable(False), _
     Description("Returns the height of a string measured with the Measure property, in twips."), _
     PropName("TextHei")> _
    Public ReadOnly Property TextHei() As Double
        Get
            ' Difference of the stored m_y1/m_y2 fields, so it reflects whatever last set them.
            Return CDbl(m_y2 - m_y1)
        End Get
    End Property

    Public ReadOnly Property TextHeight(ByVal Text As String) As Double
        Get
            ' Measured with m_CurStyle, not Doc.Style, so it can differ from how Text or Paragraph
            ' would render the same string.
            Return Doc.MeasureDirectText(Text, Nothing, Nothing, m_CurStyle).Height
        End Get
    End Property

    <PropName("TextWid"), _
     Description("Returns the width of a string measured with the Measure property, in twips."), _
     Browsable(False)> _
    Public ReadOnly Property TextWid() As Double
        Get
            ' Difference of m_x1 and m_x2; X1 writes m_x1 directly, which changes this result too.
            Return CDbl(m_x2 - m_x1)
        End Get
    End Property

    Public ReadOnly Property TextWidth(ByVal Text As String) As Double
        Get
            ' Same measuring path as TextHeight, with the same m_CurStyle.
            Return Doc.MeasureDirectText(Text, Nothing, Nothing, m_CurStyle).Width
        End Get
    End Property

    <Browsable(False), _
     Description("Returns the number of twips per printer pixel in the horizontal direction."), _
     PropName("TwipsPerPixelX")> _
    Public ReadOnly Property TwipsPerPixelX() As Double
        Get
            ' The VB6 compatibility value is taken from the screen's DPI; e.g. at 96 DPI it is
            ' 1440 / 96 = 15.
            Return Microsoft.VisualBasic.Compatibility.VB6.Support.TwipsPerPixelX()
        End Get
    End Property

    <PropName("TwipsPerPixelY"), _
     Browsable(False), _
     Description("Returns the number of twips per printer pixel in the vertical direction.")> _
    Public ReadOnly Property TwipsPerPixelY() As Double
        Get
            ' Vertical value from the same library, with the same 1440 / DPI relation.
            Return Microsoft.VisualBasic.Compatibility.VB6.Support.TwipsPerPixelY()
        End Get
    End Property

    <Category("Misc"), _
     Description("Returns the version of the control currently loaded."), _
     PropName("Version"), _
     Browsable(True)> _
    Public ReadOnly Property Version() As Integer
        Get
            ' A fixed constant.
            Return 750
        End Get
    End Property

    <DefaultValue(0), _
     DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
     Browsable(False), _
     Description("Returns or sets the left coordinate of the rectangle used with the Draw property."), _
     PropName("X1")> _
    Public Property X1() As Double
        Get
            ' Read from m_x1, which Picture uses as the left edge and TextWid as the start of its
            ' width.
            Return CDbl(m_x1)
        End Get
        Set(ByVal Value As Double)
            ' Stored without validation.
            m_x1 = Value
        End Set
    End Property

#End Region

End Class
'------------------------------------------------------------------------------
#If Not COMPCAP Then
#End If
