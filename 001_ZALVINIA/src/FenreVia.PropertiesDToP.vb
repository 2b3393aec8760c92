' Exposes part of the control's scripting surface as properties that mostly forward to the print
' document `Doc`, its preview `DocPreview`, or backing fields. The font properties each rebuild
' `Doc.Style.Font` and copy the result to `Doc.StyleTableCell.Font`, so table cells follow the
' default style. The margin setters store the raw value and then call `RecalcMargins`. `Measure`
' fills the same `m_x1`..`m_y2` fields that `Draw` later reads, so measuring and then drawing
' reuses the measured rectangle. `FindTag` and `FindText` report a one-based page number and leave
' the area of the match in `X1`..`Y2`.
Option Strict Off
Option Explicit On 
Imports C1.Win.C1PrintPreview
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports C1.C1PrintDocument
Imports C1.C1PrintDocument.Util


Partial Public Class FenreVia
    Inherits System.Windows.Forms.UserControl



#Region " Private Members (non-CLS)"


    ''' <summary>
    ''' Backing value for `IndentFirst`, kept as `Object` and stored exactly as given, with no unit
    ''' conversion.
    ''' </summary>
    Friend m_indentf As Object
    ''' <summary>
    ''' Backing value for `IndentTab`, stored exactly as given, like `m_indentf`.
    ''' </summary>
    Friend m_indentt As Object
    ''' <summary>
    ''' Backing value for `ExportFormat`; the property's `DefaultValue` of 0 describes its starting
    ''' state.
    ''' </summary>
    Friend m_ExportFormat As ExportFormatSettings
    ''' <summary>
    ''' Last value given to `PageBorder`; the `_btop`, `_bbottom`, `_bleft`, `_bright` and
    ''' `_bmiddle` flags are derived from it at the moment it is set.
    ''' </summary>
    Friend m_Borders As PageBorderSettings
    ''' <summary>
    ''' Returned as is by `ErrorCode`; no code in this file assigns it.
    ''' </summary>
    Friend m_Error As PrinterErrorSettings
    ''' <summary>
    ''' Returned as is by `ErrorDescription`, alongside `m_Error`.
    ''' </summary>
    Friend m_ErrorMsg As String
    Friend m_ExportNavBar As String
    ''' <summary>
    ''' Full text of the outline entry that `FindTag` last matched; left unchanged when a search
    ''' finds nothing.
    ''' </summary>
    Friend m_currenttagtext As String
    ''' <summary>
    ''' Zero-based index of the last matched entry within its page's outline list, not across the
    ''' document.
    ''' </summary>
    Friend m_currenttagnum As Integer


#End Region

#Region " Private Members (CLS compliant)"

#End Region

#Region "Translated Properties"

    ''' <summary>
    ''' Only the horizontal resolution (`X`) is returned; a printer with different horizontal and
    ''' vertical resolutions still reports the horizontal one.
    ''' </summary>
    <PropName("DPI"),
    Description("Returns the resolution of the printing device, in dots per inch."),
    Browsable(False)> _
    Public ReadOnly Property DPI() As Integer
        Get
            Return Doc.PageSettings.PrinterResolution.X
        End Get
    End Property

    ''' <summary>
    ''' Assigning a value draws at once and stores nothing; the shape uses whatever `m_x1`, `m_y1`,
    ''' `m_x2` and `m_y2` hold at that moment, for example the area left by `Measure`.
    ''' </summary>
    <Browsable(False),
    Description("Draws an object within the rectangle defined by the X1, Y1, X2, and Y2 properties."),
    PropName("Draw")> _
    Public WriteOnly Property Draw() As DrawSettings
        Set(ByVal Value As DrawSettings)
            ' Only the three listed settings draw anything; any other value falls through the
            ' `Select` silently.
            Select Case Value
                Case DrawSettings.doLine
                    DrawLine(m_x1, m_y1, m_x2, m_y2)
                Case DrawSettings.doRectangle
                    ' `Nothing` is passed for both trailing arguments of the rectangle and ellipse
                    ' calls.
                    DrawRectangle(m_x1, m_y1, m_x2, m_y2, Nothing, Nothing)
                Case DrawSettings.doEllipse
                    DrawEllipse(m_x1, m_y1, m_x2, m_y2, Nothing, Nothing)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' No field backs this property; it reads and writes the preview pane's back color directly, so
    ''' it reflects any change made to the pane elsewhere.
    ''' </summary>
    <DefaultValue(6),
    Description("Returns or sets the color of the area around the preview page."),
    PropName("EmptyColor"),
    Browsable(True),
    Category("GDI")> _
    Public Property EmptyColor() As Color
        Get
            Return DocPreview.PreviewPane.BackColor
        End Get
        Set(ByVal Value As Color)
            DocPreview.PreviewPane.BackColor = Value
        End Set
    End Property

    <Description("Returns a code that describes an error condition."),
    PropName("ErrorCode"),
    Browsable(False)> _
    Public ReadOnly Property ErrorCode() As PrinterErrorSettings
        Get
            Return m_Error
        End Get
    End Property

    <PropName("ErrorDescription"),
    Description("Returns a message that describes an error condition (see also the Error property)."),
    Browsable(False)> _
    Public ReadOnly Property ErrorDescription() As String
        Get
            Return m_ErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' Held in `m_ExportFile` and returned unchanged; setting it writes no file.
    ''' </summary>
    <DefaultValue(""),
    Browsable(False),
    PropName("ExportFile"),
    Description("Returns or sets the name of an export file of type defined by the ExportFormat property.")> _
    Public Property ExportFile() As String
        Get
            Return m_ExportFile
        End Get
        Set(ByVal Value As String)
            m_ExportFile = Value
        End Set
    End Property

    <DefaultValue(0),
    PropName("ExportFormat"),
    Browsable(True),
    Description("Returns or sets the format of the output file (HTML or RTF)."),
    Category("NavBar")> _
    Public Property ExportFormat() As ExportFormatSettings
        Get
            Return m_ExportFormat
        End Get
        Set(ByVal Value As ExportFormatSettings)
            m_ExportFormat = Value
        End Set
    End Property

    Public Property ExportNavBar(ByVal position As Integer) As String
        Get
            Return m_ExportNavBar
        End Get
        Set(ByVal Value As String)
            m_ExportNavBar = Value
        End Set
    End Property

    <Description("Injects raw text into the output file specified by the ExportFile property."),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
    Browsable(False),
    PropName("ExportRaw")> _
    Public Property ExportRaw() As String
        Get
            Return ""
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    ''' <summary>
    ''' Mapped straight onto `DocName`, so both names always show the same value.
    ''' </summary>
    <PropName("FileName"),
    Category("Behavior"),
    DefaultValue(""),
    Browsable(True),
    Description("Returns or sets the name of the current document.")> _
    Public Property FileName() As String
        Get
            Return DocName
        End Get
        Set(ByVal value As String)
            DocName = value
        End Set
    End Property

    ''' <summary>
    ''' Walks the outline entries of pages `StartPage` to `EndPage` and stops at the first entry
    ''' whose text begins with `Text`; on a match it records the entry text, its index and its area
    ''' in `X1`..`Y2`.
    ''' </summary>
    Public ReadOnly Property FindTag(ByVal Text As String, Optional ByVal CaseSensitive As Boolean = False, _
    Optional ByVal StartPage As Integer = 1, Optional ByVal EndPage As Integer = -1, _
    Optional ByVal StartY As Object = Nothing) As Integer
        Get
            ' -1 means through the last page, counted here from `DocPreview`, whereas `FindText`
            ' counts pages from `Doc`.
            If EndPage = -1 Then EndPage = DocPreview.PageCount
            Dim entries As ArrayList
            Dim entryIndex, pageIndex As Integer
            Dim entry As OutlineEntry
            Dim found As Integer = -1
            Dim prefix As String
            ' StartPage is one-based and the loop runs over zero-based indexes; the value
            ' returned is the one-based number of the matching page, or -1 when no tag matches.
            For pageIndex = StartPage - 1 To EndPage - 1
                ' Each page's entries are fetched separately, so entry indexes restart at zero on
                ' every page.
                entries = C1PrintPreview.FetchOutlineEntries(DocPreview.Pages(pageIndex), pageIndex)
                For entryIndex = 0 To entries.Count - 1
                    entry = CType(entries(entryIndex), OutlineEntry)
                    ' `Strings.Left` returns at most `Text.Length` characters. Searching "Chap"
                    ' matches the entry "Chapter 2" (prefix "Chap"), while the entry "Ch" yields
                    ' "Ch" and fails the comparison.
                    prefix = Strings.Left(entry.Text, Text.Length)
                    ' The third argument of `String.Compare` means ignore case, hence `Not
                    ' CaseSensitive`; this overload compares using the current culture rather than
                    ' ordinally.
                    If String.Compare(prefix, Text, Not CaseSensitive) = 0 Then
                        ' Stored one-based, so any match makes `found` at least 1 and the test
                        ' after the inner loop can use `> 0`.
                        found = pageIndex + 1
                        m_currenttagtext = entry.Text
                        m_currenttagnum = entryIndex
                        X1 = entry.PageArea.Left
                        Y1 = entry.PageArea.Top
                        X2 = entry.PageArea.Right
                        Y2 = entry.PageArea.Bottom
                        ' This leaves only the entry loop; the outer page loop is left by the
                        ' check that follows.
                        Exit For
                    End If
                Next
                If found > 0 Then
                    Exit For
                End If
            Next
            Return found
        End Get
    End Property

    ''' <summary>
    ''' Searches the text on pages StartPage to EndPage (one-based; -1 is the last page), on the first
    ''' of them only below StartY. Returns the one-based page of the first match, or -1 when there is
    ''' none, and leaves the area of the text that holds the match in X1, Y1, X2 and Y2.
    ''' </summary>
    Public ReadOnly Property FindText(ByVal Text As String, Optional ByVal CaseSensitive As Boolean = False, _
    Optional ByVal StartPage As Integer = 1, Optional ByVal EndPage As Integer = -1, _
    Optional ByVal StartY As Object = Nothing) As Integer
        Get
            ' -1 means through the last page of `Doc`.
            If EndPage = -1 Then EndPage = Doc.PageCount
            ' Ordinal comparison uses no culture rules, unlike the prefix test in `FindTag`; it is
            ' case-insensitive unless `CaseSensitive` is set.
            Dim comparison As StringComparison = StringComparison.OrdinalIgnoreCase
            If CaseSensitive Then comparison = StringComparison.Ordinal
            ' Starts `False` for every call; once it turns `True` the method returns on that same
            ' page, so it never carries over to a later page.
            Dim found As Boolean
            Dim area As RectangleF
            ' A `StartPage` below 1 is raised to 1 for the loop only. The `StartY` test below
            ' still uses the raw value, so with `StartPage` 0, page 1 is greater than 0 and its
            ' texts are not filtered by `StartY`.
            For page As Integer = Math.Max(StartPage, 1) To EndPage
                ' the topmost match on the page
                For Each t As KeyValuePair(Of String, RectangleF) In Doc.PageTexts(page - 1)
                    ' On pages after `StartPage` every text is eligible; on `StartPage` itself
                    ' only texts whose top is at or below `StartY`. `CDbl(Nothing)` is 0, so the
                    ' default accepts every top of 0 or more. The match may sit anywhere inside
                    ' the text, and an empty `Text` matches every entry because `IndexOf` of an
                    ' empty string returns 0.
                    If (page > StartPage OrElse t.Value.Top >= CDbl(StartY)) AndAlso t.Key.IndexOf(Text, comparison) >= 0 Then
                        ' Keeps the smallest top seen on the page, and the first one on a tie.
                        ' Matches at tops 300 and 120 leave the area at top 120.
                        If Not found OrElse t.Value.Top < area.Top Then area = t.Value
                        found = True
                    End If
                Next
                If found Then
                    X1 = area.Left
                    Y1 = area.Top
                    X2 = area.Right
                    Y2 = area.Bottom
                    ' `X1`..`Y2` are assigned before the page is returned, so callers can read the
                    ' area right after the call.
                    Return page
                End If
            Next
            ' Also the result when `StartPage` exceeds `EndPage` and the loop never runs.
            Return -1
        End Get
    End Property

    <PropName("Font"),
    Browsable(True),
    Description("Returns or sets the font used in default style."),
    Category("GDI")> _
    Public Overrides Property Font() As Font
        Get
            ' When `Doc.Style` is `Nothing`, a new Arial 10-point regular font is created on each
            ' read and stored nowhere.
            If Doc.Style IsNot Nothing Then
                Return Doc.Style.Font
            Else
                Return New Font("Arial", 10.0F, FontStyle.Regular)
            End If
        End Get
        Set(ByVal Value As Font)
            ' The setter writes into `Doc.Style` directly, so `Doc.Style` must already exist; the
            ' same `Font` object then goes to the table-cell style.
            Doc.Style.Font = Value
            Doc.StyleTableCell.Font = Value
        End Set
    End Property

    <PropName("FontBold"),
    DefaultValue(False),
    Browsable(False),
    Description("Returns or sets the font used in default style.")> _
    Public Property FontBold() As Boolean
        Get
            Return Doc.Style.Font.Bold
        End Get
        Set(ByVal Value As Boolean)
            ' The flag setters `FontBold`, `FontItalic`, `FontUnderline` and `FontStrikethru`
            ' share one pattern: read the current style bits, change one bit, rebuild the font and
            ' copy it to the table-cell style.
            Dim fnt As Font
            Dim fs As FontStyle
            With Doc.Style
                fnt = .Font
                fs = fnt.Style
                If Value Then
                    ' `Or` adds the bit and keeps the others: `Italic` becomes `Italic Or Bold`.
                    fs = fs Or FontStyle.Bold
                Else
                    ' `And Not` clears only this bit: `Bold Or Italic` becomes `Italic`, and a
                    ' font that is not bold is left as it was.
                    fs = fs And Not FontStyle.Bold
                End If
                ' `New Font(prototype, style)` keeps the family and size of `fnt` and changes only
                ' the style.
                .Font = New Font(fnt, fs)
                ' Without this copy, table cells would keep the previous font while the default
                ' style changed.
                Doc.StyleTableCell.Font = .Font
            End With
        End Set
    End Property

    <PropName("FontItalic"),
    DefaultValue(False),
    Description("Returns or sets the font used in default style."),
    Browsable(False)> _
    Public Property FontItalic() As Boolean
        Get
            Return Doc.Style.Font.Italic
        End Get
        Set(ByVal Value As Boolean)
            Dim fnt As Font
            Dim fs As FontStyle
            With Doc.Style
                fnt = .Font
                fs = fnt.Style
                If Value Then
                    ' Same bit handling as `FontBold`, applied to the italic flag.
                    fs = fs Or FontStyle.Italic
                Else
                    fs = fs And Not FontStyle.Italic
                End If
                .Font = New Font(fnt, fs)
                Doc.StyleTableCell.Font = .Font
            End With
        End Set
    End Property

    <Description("Returns or sets the font used in default style."),
    PropName("FontUnderline"),
    DefaultValue(False),
    Browsable(False)> _
    Public Property FontUnderline() As Boolean
        Get
            Return Doc.Style.Font.Underline
        End Get
        Set(ByVal Value As Boolean)
            Dim fnt As Font
            Dim fs As FontStyle
            With Doc.Style
                fnt = .Font
                fs = fnt.Style
                ' Same bit handling as `FontBold`, applied to the underline flag.
                If Value Then
                    fs = fs Or FontStyle.Underline
                Else
                    fs = fs And Not FontStyle.Underline
                End If
                .Font = New Font(fnt, fs)
                Doc.StyleTableCell.Font = .Font
            End With
        End Set
    End Property

    <PropName("FontStrikethru"),
    DefaultValue(False),
    Browsable(False),
    Description("Returns or sets the font used in default style.")> _
    Public Property FontStrikethru() As Boolean
        Get
            Return Doc.Style.Font.Strikeout
        End Get
        Set(ByVal Value As Boolean)
            Dim fnt As Font
            Dim fs As FontStyle
            With Doc.Style
                fnt = .Font
                fs = fnt.Style
                ' Same bit handling as `FontBold`, applied to the strikeout flag.
                If Value Then
                    fs = fs Or FontStyle.Strikeout
                Else
                    fs = fs And Not FontStyle.Strikeout
                End If
                .Font = New Font(fnt, fs)
                Doc.StyleTableCell.Font = .Font
            End With
        End Set
    End Property

    <Description("Returns or sets the font used in default style."),
    PropName("FontRegular"),
    DefaultValue(True),
    Browsable(False)> _
    Public Property FontRegular() As Boolean
        Get
            Dim fnt As Font = Doc.Style.Font
            ' True only when none of the four style flags is set; a bold font, for example, reads
            ' `False`.
            Return Not (fnt.Bold OrElse fnt.Italic OrElse fnt.Underline OrElse fnt.Strikeout)
        End Get
        Set(ByVal Value As Boolean)
            With Doc.Style
                ' Rebuilds the font as `FontStyle.Regular`, clearing bold, italic, underline and
                ' strikeout at once, while keeping family and size.
                .Font = New Font(.Font, FontStyle.Regular)
                Doc.StyleTableCell.Font = .Font
            End With
        End Set
    End Property

    <Browsable(False),
    Description("Returns or sets the font used in default style."),
    DefaultValue(12.0),
    PropName("FontSize")> _
    Public Property FontSize() As Single
        Get
            Return Doc.Style.Font.Size
        End Get
        Set(ByVal Value As Single)
            Dim charSet As Byte
            Dim family As FontFamily
            Dim fs As FontStyle
            Dim unit As GraphicsUnit
            Dim vertical As Boolean
            ' Every font attribute except size is copied from the current font: family, style,
            ' unit, GDI character set and vertical flag. A 10-point bold font set to 14 becomes
            ' 14-point bold in the same family.
            With Doc.Style
                With .Font
                    family = .FontFamily
                    fs = .Style
                    unit = .Unit
                    charSet = .GdiCharSet
                    vertical = .GdiVerticalFont
                End With
                ' The new size is taken in the current font's `Unit`, not necessarily in points.
                .Font = New Font(family, Value, fs, unit, charSet, vertical)
                Doc.StyleTableCell.Font = .Font
            End With
        End Set
    End Property

    <Browsable(False),
    PropName("FontName"),
    DefaultValue("Arial"),
    Description("Returns or sets the font used in default style.")> _
    Public Property FontName() As String
        Get
            Return Doc.Style.Font.FontFamily.Name
        End Get
        Set(ByVal Value As String)
            Dim charSet As Byte
            Dim fs As FontStyle
            Dim unit As GraphicsUnit
            Dim vertical As Boolean
            Dim size As Single
            ' Mirrors `FontSize`: size, style, unit, character set and vertical flag are kept, and
            ' only the family changes to the name given.
            With Doc.Style
                With .Font
                    size = .Size
                    fs = .Style
                    unit = .Unit
                    charSet = .GdiCharSet
                    vertical = .GdiVerticalFont
                End With
                .Font = New Font(Value, size, fs, unit, charSet, vertical)
                Doc.StyleTableCell.Font = .Font
            End With
        End Set
    End Property

    <PropName("Footer"),
    Description("Returns or sets the footer text."),
    Category("Layout"),
    Browsable(True)> _
    Public Property Footer() As String
        Get
            Return m_footertext
        End Get
        Set(ByVal Value As String)
            m_footertext = Value
        End Set
    End Property

    <Category("GDI"),
    DefaultValue(35),
    Browsable(True),
    Description("Returns or sets the color used to print headers and footers."),
    PropName("HdrColor")> _
    Public Property HdrColor() As Color
        Get
            ' Reads and writes the text color of `m_headerStyle`; the body text style in
            ' `Doc.Style` is not touched.
            Return m_headerStyle.TextColor
        End Get
        Set(ByVal Value As Color)
            m_headerStyle.TextColor = Value
        End Set
    End Property

    <Category("GDI"),
    PropName("HdrFont"),
    Browsable(True),
    Description("Returns or sets the font used to print headers and footers.")> _
    Public Property HdrFont() As Font
        Get
            Return m_headerStyle.Font
        End Get
        Set(ByVal Value As Font)
            ' A clone is stored, so the style does not hold the caller's `Font` object; disposing
            ' the caller's font later leaves this one intact. A `Nothing` value fails on the
            ' `Clone` call.
            m_headerStyle.Font = CType(Value.Clone(), Font)
        End Set
    End Property

    <Browsable(False),
    PropName("hDC"),
    Description("Returns the control's current hDC.")> _
    Public ReadOnly Property hDC() As Long
        Get
            ' `RenderDirectGraphicsBegin` must be matched by `RenderDirectGraphicsEnd`, and
            ' `GetHdc` by `ReleaseHdc` before the `Graphics` is used again; both pairs close
            ' before the value is returned.
            Dim g As Graphics = Doc.RenderDirectGraphicsBegin(0, 0)
            Dim hdcPtr As IntPtr = g.GetHdc()
            ' The handle is widened to 64 bits with `ToInt64` so it fits the `Long` return type on
            ' both 32- and 64-bit processes.
            Dim result As Long = hdcPtr.ToInt64()
            g.ReleaseHdc(hdcPtr)
            Doc.RenderDirectGraphicsEnd()
            Return result
        End Get
    End Property

    <Category("Layout"),
    PropName("Header"),
    Browsable(True),
    Description("Returns or sets the header text.")> _
    Public Property Header() As String
        Get
            Return m_headertext
        End Get
        Set(ByVal Value As String)
            m_headertext = Value
        End Set
    End Property

    <Description("Returns or sets an additional left indent for the first line of each paragraphs, in twips."),
    Browsable(True),
    TypeConverter(GetType(C1ObjectConverter)),
    Category("Layout"),
    PropName("IndentFirst"),
    DefaultValue(0)> _
    Public Property IndentFirst() As Object
        Get
            Return m_indentf
        End Get
        Set(ByVal Value As Object)
            m_indentf = Value
        End Set
    End Property

    ''' <summary>
    ''' Returne the indent for the paragraph.  
    ''' </summary>
    ''' <remarks>
    ''' Indents for paragraphs are specified in code by setting the IndentLeft,
    ''' IndentRight, IndentFirst, and 
    ''' IndentTab properties.
    '''<para>
    ''' The IndentLeft, IndentRight, and IndentFirst properties specify the coordinates as offsets to the 
    ''' left margin for the body of the document area or the column area.
    '''</para>
    '''<para>
    ''' The IndentLeft, IndentRight, IndentFirst, and IndentTab properties specify the coordinates
    ''' in TWIPS.
    '''</para>
    ''' <code lang="VB">
    ''' FenreVia1.IndentFirst = "0tw" 
    '''</code>
    ''' <seealso cref="IndentTab"></seealso>
    ''' <seealso cref="IndentLeft"></seealso>
    ''' <seealso cref="IndentRight"></seealso>
    ''' <seealso cref="MarginLeft"></seealso>
    ''' <seealso cref="MarginRight"></seealso>
    ''' <seealso cref="MarginBottom"></seealso>
    ''' <seealso cref="MarginTop"></seealso>
    ''' <seealso cref="MarginFooter"></seealso>
    ''' <seealso cref="MarginHeader"></seealso>
    ''' <seealso cref="FenreVia"></seealso>
    ''' </remarks>
    <PropName("IndentLeft"),
    DefaultValue("0tw"),
    Browsable(True),
    Description("Returns or sets the left indent for paragraphs, in twips."),
    TypeConverter(GetType(C1ObjectConverter)),
    Category("Layout")> _
    Public Property IndentLeft() As Object
        Get
            ' The getter reads `Spacing.Left`, while the setter assigns through
            ' `Spacing.LeftUnit.UnitValue`, which takes the `Object` as given, such as a number or
            ' a unit string like the "0tw" default.
            Return Doc.Style.Spacing.Left
        End Get
        Set(ByVal Value As Object)
            Doc.Style.Spacing.LeftUnit.UnitValue = Value
        End Set
    End Property


    ''' <summary>
    '''   Returns or sets the right indent for paragraphs, in twips.
    ''' </summary>
    ''' <remarks>
    ''' Indents for paragraphs are specified in code by setting the 
    ''' left and right indent properties for the document in the FenreVia object.
    ''' Apply this property to specify the coordinates as offsets to the 
    ''' left margin for the body of the document area or the column area
    ''' <code lang="VB">
    ''' FenreVia1.IndentRight = "1tw" 'This prints a statement with one TWIPS indentation to the right margin 
    '''	'from the right margin. 
    '''</code>
    ''' <seealso cref="IndentTab"></seealso>
    ''' <seealso cref="IndentLeft"></seealso>
    ''' <seealso cref="IndentFirst"></seealso>
    ''' </remarks>
    <DefaultValue("0tw"),
    PropName("IndentRight"),
    Browsable(True),
    Description("Returns or sets the right indent for paragraphs, in twips."),
    TypeConverter(GetType(C1ObjectConverter)),
    Category("Layout")> _
    Public Property IndentRight() As Object
        Get
            ' Same getter and setter split as `IndentLeft`, using `Spacing.Right` and
            ' `Spacing.RightUnit`.
            Return Doc.Style.Spacing.Right
        End Get
        Set(ByVal Value As Object)
            Doc.Style.Spacing.RightUnit.UnitValue = Value
        End Set
    End Property

    <Browsable(True),
    PropName("IndentTab"),
    TypeConverter(GetType(C1ObjectConverter)),
    Category("Layout"),
    DefaultValue(720),
    Description("Returns or sets an additional left indent for the first line of each paragraphs, in twips.")> _
    Public Property IndentTab() As Object
        Get
            Return m_indentt
        End Get
        Set(ByVal Value As Object)
            m_indentt = Value
        End Set
    End Property

    <Category("Layout"),
    Description("Returns or sets the line spacing, as a percentage (e.g. 100 is single spacing, 200 is double spacing)."),
    DefaultValue(100),
    Browsable(True),
    PropName("LineSpacing")> _
    Public Property LineSpacing() As Single
        Get
            ' Passed straight through to `Doc.Style.LineSpacing`, with no range check; 100 is
            ' single spacing and 200 double.
            Return Doc.Style.LineSpacing
        End Get
        Set(ByVal Value As Single)
            Doc.Style.LineSpacing = Value
        End Set
    End Property

    <PropName("MarginBottom"),
    RefreshProperties(RefreshProperties.Repaint),
    DefaultValue("1440tw"),
    Browsable(True),
    Description("Returns or sets the bottom margin, in twips."),
    TypeConverter(GetType(C1ObjectConverter)),
    Category("Layout")> _
    Public Property MarginBottom() As Object
        Get
            ' The getter returns the raw stored value as given, not a converted or recalculated
            ' margin.
            Return m_bottom
        End Get
        Set(ByVal Value As Object)
            ' Every margin setter stores the raw value first and then calls `RecalcMargins`, so
            ' each single change triggers one recalculation.
            m_bottom = Value
            RecalcMargins()
        End Set
    End Property

    <DefaultValue(0),
    TypeConverter(GetType(C1ObjectConverter)),
    Category("Layout"),
    PropName("MarginFooter"),
    RefreshProperties(RefreshProperties.Repaint),
    Browsable(True),
    Description("Returns or sets the footer margin, in twips.")> _
    Public Property MarginFooter() As Object
        Get
            Return m_footer
        End Get
        Set(ByVal Value As Object)
            m_footer = Value
            RecalcMargins()
        End Set
    End Property

    <DefaultValue(0),
    Description("Returns or sets the header margin, in twips."),
    TypeConverter(GetType(C1ObjectConverter)),
    RefreshProperties(RefreshProperties.Repaint),
    Browsable(True),
    PropName("MarginHeader"),
    Category("Layout")> _
    Public Property MarginHeader() As Object
        Get
            Return m_header
        End Get
        Set(ByVal Value As Object)
            m_header = Value
            RecalcMargins()
        End Set
    End Property

    <RefreshProperties(RefreshProperties.Repaint),
    PropName("MarginTop"),
    DefaultValue("1440tw"),
    Browsable(True),
    Description("Returns or sets the top margin, in twips."),
    TypeConverter(GetType(C1ObjectConverter)),
    Category("Layout")> _
    Public Property MarginTop() As Object
        Get
            Return m_top
        End Get
        Set(ByVal Value As Object)
            m_top = Value
            RecalcMargins()
        End Set
    End Property

    <Description("Returns or sets the left margin, in twips."),
    Browsable(True),
    DefaultValue("1440tw"),
    Category("Layout"),
    TypeConverter(GetType(C1ObjectConverter)),
    PropName("MarginLeft")> _
    Public Property MarginLeft() As Object
        Get
            Return m_left
        End Get
        Set(ByVal Value As Object)
            m_left = Value
            RecalcMargins()
        End Set
    End Property

    <TypeConverter(GetType(C1ObjectConverter)),
    Browsable(True),
    Category("Layout"),
    PropName("MarginRight"),
    DefaultValue("1440tw"),
    Description("Returns or sets the right margin, in twips.")> _
    Public Property MarginRight() As Object
        Get
            Return m_right
        End Get
        Set(ByVal Value As Object)
            m_right = Value
            RecalcMargins()
        End Set
    End Property

    <PropName("Measure"),
    Description("Returns width and height of a string, in twips, in TextWid and TextHei properties."),
    Browsable(False)> _
    Public WriteOnly Property Measure() As String
        Set(ByVal Value As String)
            ' The measured rectangle overwrites `m_x1`..`m_y2`, the same fields `Draw` uses, so
            ' measuring a string and then setting `Draw` to `doRectangle` draws around the
            ' measured area.
            Dim tdo As C1.C1PrintDocument.MeasureInfo = Doc.MeasureBlockText(Value)
            m_x1 = tdo.RenderedArea.Left
            m_y1 = tdo.RenderedArea.Top
            m_x2 = tdo.RenderedArea.Right
            m_y2 = tdo.RenderedArea.Bottom
        End Set
    End Property

    <Browsable(False),
    PropName("Measuring"),
    Description("Returns True if the control is measuring text, False if it is rendering."),
    DefaultValue(False)> _
    Public Property Measuring() As Boolean
        Get
            ' Only stored and returned here; setting it changes no rendering by itself.
            Return m_Measuring
        End Get
        Set(ByVal Value As Boolean)
            m_Measuring = Value
        End Set
    End Property

    <PropName("NavBar"),
    Category("NavBar"),
    DefaultValue(3),
    Browsable(True),
    Description("Returns or sets whether to display the document navigation bar.")> _
    Public Property NavBar() As NavBarSettings
        Get
            Dim result As NavBarSettings
            ' A hidden toolbar reads as `vpnbNone` whatever its dock. When it is visible, the dock
            ' picks top or bottom, and the visibility of `Buttons(2)` picks the variant with or
            ' without print.
            If Not DocPreview.ToolBar.Visible Then
                result = NavBarSettings.vpnbNone
            ElseIf DocPreview.ToolBar.Dock = DockStyle.Top Then
                If DocPreview.ToolBar.Buttons(2).Visible Then
                    result = NavBarSettings.vpnbTopPrint
                Else
                    result = NavBarSettings.vpnbTop
                End If
            ElseIf DocPreview.ToolBar.Dock = DockStyle.Bottom Then
                If DocPreview.ToolBar.Buttons(2).Visible Then
                    result = NavBarSettings.vpnbBottomPrint
                Else
                    result = NavBarSettings.vpnbBottom
                End If
            End If
            Return result
        End Get
        Set(ByVal Value As NavBarSettings)
            Select Case Value
                Case NavBarSettings.vpnbNone
                    ' `vpnbNone` only hides the toolbar and keeps its dock and button state. The
                    ' other settings set visibility, dock and `Buttons(2)` together, so the getter
                    ' reads back the value that was set.
                    DocPreview.ToolBar.Visible = False
                Case NavBarSettings.vpnbTop
                    DocPreview.ToolBar.Visible = True
                    DocPreview.ToolBar.Dock = DockStyle.Top
                    DocPreview.ToolBar.Buttons(2).Visible = False
                Case NavBarSettings.vpnbBottom
                    DocPreview.ToolBar.Visible = True
                    DocPreview.ToolBar.Dock = DockStyle.Bottom
                    DocPreview.ToolBar.Buttons(2).Visible = False
                Case NavBarSettings.vpnbTopPrint
                    DocPreview.ToolBar.Visible = True
                    DocPreview.ToolBar.Dock = DockStyle.Top
                    DocPreview.ToolBar.Buttons(2).Visible = True
                Case NavBarSettings.vpnbBottomPrint
                    DocPreview.ToolBar.Visible = True
                    DocPreview.ToolBar.Dock = DockStyle.Bottom
                    DocPreview.ToolBar.Buttons(2).Visible = True
            End Select
        End Set
    End Property

    <Browsable(False),
    Description("Returns the number of printing devices available."),
    PropName("NDevices")> _
    Public ReadOnly Property NDevices() As Integer
        Get
            ' Counts the printers installed on the machine, independent of the printer `Doc`
            ' currently uses.
            Return PrinterSettings.InstalledPrinters.Count
        End Get
    End Property

    <PropName("Orientation"),
    Description("Returns or sets the paper orientation."),
    Browsable(False)> _
    Public Property Orientation() As OrientationSettings
        Get
            If Doc.PageSettings.Landscape Then
                Return OrientationSettings.orLandscape
            Else
                Return OrientationSettings.orPortrait
            End If
        End Get
        Set(ByVal Value As OrientationSettings)
            ' Any value other than `orLandscape` sets portrait.
            Doc.PageSettings.Landscape = (Value = OrientationSettings.orLandscape)
        End Set
    End Property

    <Description("Returns or sets the type of border to draw around each page."),
    PropName("PageBorder"),
    DefaultValue(0),
    Browsable(True),
    Category("Layout")> _
    Public Property PageBorder() As PageBorderSettings
        Get
            Return m_Borders
        End Get
        Set(ByVal Value As PageBorderSettings)
            m_Borders = Value
            ' All five flags are cleared first, so switching between settings never leaves a stale
            ' side on.
            _btop = False
            _bbottom = False
            _bleft = False
            _bright = False
            _bmiddle = False
            ' The top edge is on for `pbTop`, `pbTopBottom`, `pbBox`, `pbColTopBottom`, `pbAll`
            ' and `pbColTop`; for example, `pbTopBottom` turns on only top and bottom apart from
            ' the middle rule below.
            If m_Borders = PageBorderSettings.pbTop Or m_Borders = PageBorderSettings.pbTopBottom Or _
                m_Borders = PageBorderSettings.pbBox Or m_Borders = PageBorderSettings.pbColTopBottom Or _
                m_Borders = PageBorderSettings.pbAll Or m_Borders = PageBorderSettings.pbColTop Then _btop = True
            If m_Borders = PageBorderSettings.pbBottom Or m_Borders = PageBorderSettings.pbTopBottom Or _
                m_Borders = PageBorderSettings.pbBox Or m_Borders = PageBorderSettings.pbColBottom Or _
                m_Borders = PageBorderSettings.pbColTopBottom Or m_Borders = PageBorderSettings.pbAll Then _bbottom = True
            ' The middle line depends on the enum order: any value at or above `pbColumns`
            ' qualifies, and only when `Doc` has exactly two columns at the time of setting. A
            ' later column change does not refresh the flag until `PageBorder` is set again.
            If Doc.ColumnCount = 2 And m_Borders >= PageBorderSettings.pbColumns Then _bmiddle = True
            ' Only `pbAll` and `pbBox` turn on the left and right edges.
            If m_Borders = PageBorderSettings.pbAll Or m_Borders = PageBorderSettings.pbBox Then
                _bleft = True
                _bright = True
            End If
        End Set
    End Property

    <Browsable(False),
    Description("Returns the number of pages in the current document."),
    PropName("PageCount")> _
    Public ReadOnly Property PageCount() As Integer
        Get
            ' This is the same count that `FindText` uses for an `EndPage` of -1.
            Return Doc.PageCount
        End Get
    End Property

    ''' <summary>
    ''' `PaperSize` dimensions are in hundredths of an inch. Letter paper (850 x 1100) in landscape
    ''' gives a height from 850. `Val` reads the leading number of the converted string and yields 0
    ''' when there is none.
    ''' </summary>
    <Description("Returns the page height, in twips."),
    PropName("PageHeight"),
    Browsable(False)> _
    Public ReadOnly Property PageHeight() As Double
        Get
            ' Taken from the paper size, turned with the orientation, converted by ConvHInDoc.
            Return Val(ConvHInDoc(If(Doc.PageSettings.Landscape, Doc.PageSettings.PaperSize.Width, Doc.PageSettings.PaperSize.Height)))
        End Get
    End Property

    <PropName("PageWidth"),
    Browsable(False),
    Description("Returns the page width, in twips.")> _
    Public ReadOnly Property PageWidth() As Double
        Get
            ' Taken from the paper size, turned with the orientation, converted by ConvHInDoc.
            Return Val(ConvHInDoc(If(Doc.PageSettings.Landscape, Doc.PageSettings.PaperSize.Height, Doc.PageSettings.PaperSize.Width)))
        End Get
    End Property

#End Region

End Class
