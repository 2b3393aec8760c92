' Adapts a property-and-action printing interface onto the document object Doc and the preview
' DocPreview of the imported print-document library. Table output goes through the shared
' CurrentTableRO. StartTable clears it, applies the border setting and raises m_TableStarted.
' Cells are then filled, and TableCellsSetting restyles ranges of them. EndTable renders the table
' into Doc, updates the coordinates and clears the table again. The Calc* properties measure text,
' pictures or tables without rendering them, and leave the result box in m_x1..m_y2, anchored at
' the cursor held in m_curx/m_cury. Printer and page properties mostly pass straight through to
' DocPreview.PrinterSettings or Doc.PageSettings, and Action runs a command at the moment it is
' assigned.
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms


Imports C1.C1PrintDocument

Partial Public Class FenreVia
    Inherits UserControl

#Region " Preview Stuff "

#End Region

#Region " members and defs "

    ''' <summary>
    ''' Style passed to the library when CalcParagraph and CalcText measure text, so those
    ''' measurements follow whatever font and layout it currently holds.
    ''' </summary>
    Friend m_CurStyle As C1DocStyle

#End Region

#Region " Tables "
    ''' <summary>
    ''' Applies one setting, with one Value, to every cell of a rectangle in CurrentTableRO. A -1
    ''' bound widens the rectangle: row1 becomes 0, row2 the body row count, col1 becomes 1 and col2
    ''' the column count. Both For loops include their end values. For example, row1=2, row2=2,
    ''' col1=-1, col2=-1 on a 4-column table visits cells (2,1) through (2,4).
    ''' </summary>
    Private Sub TableCellsSetting(ByVal setting As TableCellSettings, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, ByVal Value As Object)

        Dim r1, r2, c1, c2 As Integer
        If row1 = -1 Then
            r1 = 0
        Else
            r1 = row1
        End If
        If row2 = -1 Then
            r2 = CurrentTableRO.Body.Rows.Count
        Else
            r2 = row2
        End If
        If col1 = -1 Then
            c1 = 1
        Else
            c1 = col1
        End If
        If col2 = -1 Then
            c2 = CurrentTableRO.Columns.Count
        Else
            c2 = col2
        End If

        ' Scratch variables are shared across loop iterations; each Case sets the ones it reads
        ' before using them.
        Dim c As TableCell
        Dim ri, ci As Integer
        Dim cellImage As RenderImage
        Dim alignHorz As AlignHorzEnum
        Dim alignVert As AlignVertEnum
        Dim cellStyle As C1DocStyle
        Dim f As Font
        Dim style As FontStyle

        For ri = r1 To r2
            For ci = c1 To c2
                ' FetchTableCell resolves each cell. Every cell in the range receives the same
                ' Value, so tcText writes identical text into all of them.
                c = FetchTableCell(CurrentTableRO, ri, ci)

                Select Case setting
                    Case TableCellSettings.tcColSpan
                        ' Value is an Object assigned with implicit conversion, so a value that
                        ' cannot become the span type fails at run time for the first cell and
                        ' stops the loop.
                        c.SpanColumns = Value
                    Case TableCellSettings.tcText
                        c.RenderText.Text = Value
                    Case TableCellSettings.tcAlign
                        ' One legacy alignment value is split into separate horizontal and
                        ' vertical parts, written back through alignHorz and alignVert.
                        TextAlignToC1Doc(CType(Value, TextAlignSettings), alignHorz, alignVert)
                        ' The alignment goes onto StyleTableCell, the same style that the font and
                        ' text colour cases use.
                        cellStyle = c.StyleTableCell
                        cellStyle.TextAlignHorz = alignHorz
                        cellStyle.TextAlignVert = alignVert
                    Case TableCellSettings.tcBackColor
                        ' The background colour is set on c.Style, not on StyleTableCell like the
                        ' other visual settings.
                        c.Style.BackColor = Value
                    Case TableCellSettings.tcForeColor
                        c.StyleTableCell.TextColor = Value
                    Case TableCellSettings.tcFont
                        ' A new Font is built from the given one with its own style, so the cell
                        ' does not hold the caller's Font instance.
                        c.StyleTableCell.Font = New Font(CType(Value, Font), CType(Value, Font).Style)
                    Case TableCellSettings.tcFontName
                        cellStyle = c.StyleTableCell
                        f = cellStyle.Font
                        ' Any exception from building the font is swallowed. The cell keeps its
                        ' previous font and the loop moves on to the remaining cells.
                        Try
                            cellStyle.Font = New Font(Value.ToString, f.Size, f.Style, f.Unit, f.GdiCharSet)
                        Catch
                        End Try
                    Case TableCellSettings.tcFontSize
                        cellStyle = c.StyleTableCell
                        f = cellStyle.Font
                        ' Keeps family, style, unit and charset and changes only the size. Unlike
                        ' tcFontName this is not guarded, so a size the Font constructor rejects,
                        ' such as 0, throws and leaves the later cells untouched.
                        cellStyle.Font = New Font(f.FontFamily.Name, CType(Value, Single), f.Style, f.Unit, f.GdiCharSet)
                    Case TableCellSettings.tcFontBold
                        cellStyle = c.StyleTableCell
                        f = cellStyle.Font
                        style = f.Style
                        ' The four font-flag cases set or clear one bit and keep the others. With
                        ' Bold|Italic, clearing Bold gives (Bold Or Italic) And Not Bold = Italic.
                        If CType(Value, Boolean) Then
                            style = style Or FontStyle.Bold
                        Else
                            style = style And (Not FontStyle.Bold)
                        End If
                        cellStyle.Font = New Font(f, style)
                    Case TableCellSettings.tcFontItalic
                        cellStyle = c.StyleTableCell
                        f = cellStyle.Font
                        style = f.Style
                        If CType(Value, Boolean) Then
                            style = style Or FontStyle.Italic
                        Else
                            style = style And (Not FontStyle.Italic)
                        End If
                        cellStyle.Font = New Font(f, style)
                    Case TableCellSettings.tcFontUnderline
                        cellStyle = c.StyleTableCell
                        f = cellStyle.Font
                        style = f.Style
                        If CType(Value, Boolean) Then
                            style = style Or FontStyle.Underline
                        Else
                            style = style And (Not FontStyle.Underline)
                        End If
                        cellStyle.Font = New Font(f, style)
                    Case TableCellSettings.tcFontStrikethru
                        cellStyle = c.StyleTableCell
                        f = cellStyle.Font
                        style = f.Style
                        If CType(Value, Boolean) Then
                            style = style Or FontStyle.Strikeout
                        Else
                            style = style And (Not FontStyle.Strikeout)
                        End If
                        cellStyle.Font = New Font(f, style)
                    Case TableCellSettings.tcPicture
                        ' A separate RenderImage is made for each cell and replaces whatever
                        ' render object the cell held, including its text.
                        cellImage = New RenderImage(Doc)
                        cellImage.Image = Value
                        c.RenderObject = cellImage
                    Case TableCellSettings.tcPictureAlign
                        ' AlignToC1Doc converts the legacy alignment value to the library's image
                        ' alignment.
                        c.StyleTableCell.ImageAlign = AlignToC1Doc(CType(Value, AlignSettings))
                    Case TableCellSettings.tcRowSpan
                        c.SpanRows = Value
                End Select

            Next
        Next
    End Sub

    ''' <summary>
    ''' SetupTable reads m_TableBorder at this point, so changing TableBorder after StartTable only
    ''' affects the next table.
    ''' </summary>
    Public Sub StartTable()
        ClearTable(CurrentTableRO, True)
        SetupTable(CurrentTableRO, m_TableBorder)
        m_TableStarted = True
    End Sub

    Public Sub EndTable()
        ' CheckOpenState runs before rendering so the table has an open document to go into.
        CheckOpenState()
        ' The block's render result is handed to RefreshCoords, so the cursor properties reflect
        ' where the table ended.
        RefreshCoords(Doc.RenderBlock(CurrentTableRO), False)
        ' Clearing after rendering leaves CurrentTableRO empty for the next StartTable or
        ' CalcTable.
        ClearTable(CurrentTableRO, True)
        m_TableStarted = False
    End Sub

#End Region

    ''' <summary>
    ''' Widths are exchanged as unit strings such as "0tw". Any value is turned into a string with
    ''' CStr and parsed by the unit object.
    ''' </summary>
    <DescriptionAttribute("Returns or sets the width of the borders between table cells."), _
    Browsable(True), DefaultValue("0tw"), CategoryAttribute("Table"), _
    TypeConverterAttribute(GetType(C1ObjectConverter)), PropName("TablePen")> _
    Public Property TablePen() As Object
        Get
            Return m_TablePen.UnitValue
        End Get
        Set(ByVal Value As Object)
            m_TablePen.UnitValue = CStr(Value)
        End Set
    End Property

    <PropName("TablePenLR"), CategoryAttribute("Table"), DefaultValue("0tw"), _
    DescriptionAttribute("Returns or sets the width of the left and right table borders."), _
    Browsable(True), TypeConverter(GetType(C1ObjectConverter))> _
    Public Property TablePenLR() As Object
        Get
            Return m_TablePenLR.UnitValue
        End Get
        Set(ByVal Value As Object)
            m_TablePenLR.UnitValue = CStr(Value)
        End Set
    End Property

    <DefaultValue("0tw"), CategoryAttribute("Table"), PropName("TablePenTB"), _
    DescriptionAttribute("Returns or sets the width of the top and bottom table borders."), _
    Browsable(True), TypeConverter(GetType(C1ObjectConverter))> _
    Public Property TablePenTB() As Object
        Get
            Return m_TablePenTB.UnitValue
        End Get
        Set(ByVal Value As Object)
            m_TablePenTB.UnitValue = CStr(Value)
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; StartTable reads it through SetupTable.
    ''' </summary>
    <DefaultValue(7), DescriptionAttribute("Returns or sets the type of border for tables."), _
    CategoryAttribute("Table"), PropName("TableBorder"), Browsable(True)> _
    Public Property TableBorder() As TableBorderSettings
        Get
            Return m_TableBorder
        End Get
        Set(ByVal Value As TableBorderSettings)
            m_TableBorder = Value
        End Set
    End Property

    ''' <summary>
    ''' Two characters: the first separates columns and the second separates rows. "|;" gives '|'
    ''' for columns and ';' for rows.
    ''' </summary>
    <DescriptionAttribute("Returns or sets the characters used by tables as row and column separators."), _
    Browsable(True), DefaultValue("|;"), CategoryAttribute("Table"), PropName("TableSep")> _
    Public Property TableSep() As String
        Get
            Return CType(m_TableSepCol, String) & CType(m_TableSepRow, String)
        End Get
        Set(ByVal Value As String)
            ' Characters after the second are ignored. A string shorter than two characters makes
            ' Chars throw and leaves the separators as they were or half-updated.
            m_TableSepCol = Value.Chars(0)
            m_TableSepRow = Value.Chars(1)
        End Set
    End Property

    ''' <summary>
    ''' Writes straight to the abort form's title, so the change shows the next time that form is
    ''' shown.
    ''' </summary>
    <PropName("AbortCaption"), Browsable(True), _
     DescriptionAttribute("Returns or sets the caption for the default Abort dialog."), _
     CategoryAttribute("AbortWindow"), DefaultValue("Printing...")> _
    Public Property AbortCaption() As String
        Get
            Return m_AbortWindow.Text
        End Get
        Set(ByVal Value As String)
            m_AbortWindow.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Held in a field rather than on the form; the "%s" in the default is left for the code that
    ''' builds the dialog text.
    ''' </summary>
    <DefaultValue("on the %s")> _
    <PropName("AbortTextDevice")> _
    <CategoryAttribute("AbortWindow")> _
    <DescriptionAttribute("Returns or sets the caption for the Device string in the default Abort dialog.")> _
    <Browsable(True)> _
    Public Property AbortTextDevice() As String
        Get
            Return m_ADevice
        End Get
        Set(ByVal value As String)
            m_ADevice = value
        End Set
    End Property

    <PropName("AbortTextPage"), Browsable(True), _
     DescriptionAttribute("Returns or sets the caption for the Page string in the default Abort dialog."), _
     CategoryAttribute("AbortWindow"), DefaultValue("Now printing Page %d of")> _
    Public Property AbortTextPage() As String
        Get
            Return m_ATextPage
        End Get
        Set(ByVal Value As String)
            m_ATextPage = Value  'modified to hold text for both labels not in form but in property
        End Set
    End Property

    <DefaultValue("Cancel")> _
    <PropName("AbortTextButton")> _
    <CategoryAttribute("AbortWindow")> _
    <DescriptionAttribute("Returns or sets the caption for the button in the default Abort dialog.")> _
    <Browsable(True)> _
    Public Property AbortTextButton() As String
        Get
            Return m_AbortWindow.btnCancel.Text
        End Get
        Set(ByVal Value As String)
            m_AbortWindow.btnCancel.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Only a flag; the printing code decides from it whether to show m_AbortWindow.
    ''' </summary>
    <PropName("AbortWindow"), Browsable(True), _
     DescriptionAttribute("Returns or sets whether an Abort dialog will appear while the control is printing."), _
     CategoryAttribute("AbortWindow"), DefaultValue(True)> _
    Public Property AbortWindow() As Boolean
        Get
            Return m_ShowAbortWin
        End Get
        Set(ByVal Value As Boolean)
            m_ShowAbortWin = Value
        End Set
    End Property

    <DefaultValue(0), _
    CategoryAttribute("AbortWindow"), Browsable(True), _
    DescriptionAttribute("Returns or sets the placement for the default Abort dialog."), _
    PropName("AbortWindowPos")> _
    Public Property AbortWindowPos() As AbortWindowPosSettings
        Get
            Return m_AbortPos
        End Get
        Set(ByVal Value As AbortWindowPosSettings)
            m_AbortPos = Value
        End Set
    End Property

    ''' <summary>
    ''' Works as a command trigger. Reading always returns paNone, and assigning runs the chosen
    ''' operation at once. Values not listed do nothing.
    ''' </summary>
    <DefaultValue(0), _
    DescriptionAttribute("Executes an action such as 'StartDoc' or 'EndDoc'"), _
    Browsable(False), PropName("Action")> _
    Public Property Action() As ActionEnum
        Get
            Return ActionEnum.paNone
        End Get
        Set(ByVal Value As ActionEnum)
            Select Case Value
                Case ActionEnum.paNone ' do nothing
                Case ActionEnum.paPrintFile
                    ' The only difference from paChoosePrintFile is the Boolean, which the other
                    ' print calls here use to mean a dialog is shown first.
                    PrintFile(FileName, False)
                Case ActionEnum.paChoosePrintFile
                    PrintFile(FileName, True)
                Case ActionEnum.paStartDoc
                    StartDoc()
                Case ActionEnum.paNewPage
                    NewPage()
                Case ActionEnum.paNewCol
                    NewColumn()
                Case ActionEnum.paEndDoc
                    EndDoc()
                Case ActionEnum.paAbortDoc
                    KillDoc()
                Case ActionEnum.paPrintPage
                    ' Passing PreviewPage as both the first and the last page prints only the page
                    ' shown in the preview.
                    Me.DocPreview.Print(False, PreviewPage, PreviewPage)
                Case ActionEnum.paChoosePrintPage
                    Me.DocPreview.Print(True, PreviewPage, PreviewPage)
                Case ActionEnum.paCopyPage
                    ' Puts the image of Doc.CurrentPage from the preview's page list on the
                    ' clipboard; the index is used unchanged.
                    System.Windows.Forms.Clipboard.SetDataObject(DocPreview.Pages(Me.Doc.CurrentPage).PageImage)
                Case ActionEnum.paPrintAll
                    PrintDoc(False, 1, -1)
                Case ActionEnum.paChoosePrintAll
                    PrintDialog(DialogType.pdPrint)
                Case ActionEnum.paChoosePrinter
                    PrintDialog(DialogType.pdPrinterSetup)
                Case ActionEnum.paPageSetup
                    PrintDialog(DialogType.pdPageSetup)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Reading returns False and assignments are discarded.
    ''' </summary>
    <DescriptionAttribute("Returns or sets whether RTF text should be automatically detected."), _
    Browsable(True), CategoryAttribute("Behavior"), PropName("AutoRTF"), DefaultValue(False)> _
    Public Property AutoRTF() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Derived from Doc.Style.BackColor. Only Color.Transparent reads as transparent; any other
    ''' colour, not just white, reads as opaque.
    ''' </summary>
    <PropName("BackStyle"), Browsable(False), _
     DescriptionAttribute("Returns or sets whether text is transparent or opaque."), _
     DefaultValue(0)> _
    Public Property BackStyle() As DrawBackStyleSettings
        Get
            If Doc.Style.BackColor.Equals(Color.Transparent) Then
                Return DrawBackStyleSettings.bkTransparent
            Else
                Return DrawBackStyleSettings.bkOpaque
            End If
        End Get
        Set(ByVal Value As DrawBackStyleSettings)
            Select Case value
                Case DrawBackStyleSettings.bkOpaque
                    ' Choosing opaque always resets the background to white and overwrites any
                    ' earlier colour.
                    Doc.Style.BackColor = Color.White
                Case DrawBackStyleSettings.bkTransparent
                    Doc.Style.BackColor = Color.Transparent
            End Select
        End Set
    End Property

    <DefaultValue(35), PropName("BrushColor"), Browsable(True), CategoryAttribute("GDI"), _
     DescriptionAttribute("Returns or sets the color of the brush used to fill graphical objects.")> _
    Public Property BrushColor() As Color
        Get
            Return Doc.Style.ShapeFillColor
        End Get
        Set(ByVal Value As Color)
            Doc.Style.ShapeFillColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Derived from ShapeFillColor in the same way as BackStyle.
    ''' </summary>
    <PropName("BrushStyle"), CategoryAttribute("GDI"), DefaultValue(0), _
     Browsable(True), _
     DescriptionAttribute("Returns or sets the style of the brush used to fill graphical objects.")> _
    Public Property BrushStyle() As BrushStyleSettings
        Get
            If Doc.Style.ShapeFillColor.Equals(Color.Transparent) Then
                Return BrushStyleSettings.bsTransparent
            Else
                Return BrushStyleSettings.bsSolid
            End If
        End Get
        Set(ByVal Value As BrushStyleSettings)
            Select Case Value
                ' bsSolid changes nothing, so after bsTransparent the fill stays transparent until
                ' BrushColor is set to a visible colour.
                Case BrushStyleSettings.bsSolid
                Case BrushStyleSettings.bsTransparent
                    Doc.Style.ShapeFillColor = Color.Transparent
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Measures without rendering and without moving the cursor. The box starts at the cursor: with
    ''' m_curx 1440 and a width of 2880, m_x1 is 1440 and m_x2 is 4320.
    ''' </summary>
    <PropName("CalcParagraph"), DescriptionAttribute("Calculates the size of a paragraph, in twips, and returns results in TextWid, TextHei, X1, Y1, X2, and Y1."), Browsable(False)> _
    Public WriteOnly Property CalcParagraph() As String
        Set(ByVal Value As String)
            Dim ri As MeasureInfo
            ri = Doc.MeasureBlockText(Value, m_CurStyle)
            m_x1 = m_curx
            m_y1 = m_cury
            m_x2 = m_x1 + ri.Width
            m_y2 = m_y1 + ri.Height
        End Set
    End Property

    ''' <summary>
    ''' Reusable image object for CalcPicture; each call replaces its Image.
    ''' </summary>
    Private WithEvents CurrentImageRO As RenderImage
    Private CurrentTextRO As RenderText
    <DescriptionAttribute("Calculates the size of a picture, in twips, and returns results in TextWid, TextHei, X1, Y1, X2, and Y1."), _
     Browsable(False), PropName("CalcPicture")> _
    Public WriteOnly Property CalcPicture() As Image
        Set(ByVal Value As Image)
            Dim ri As MeasureInfo
            ' The picture is attached to the shared render object first, because MeasureBlock
            ' measures a render object, not a bare image.
            CurrentImageRO.Image = Value
            ri = Doc.MeasureBlock(CurrentImageRO)
            m_x1 = m_curx
            m_y1 = m_cury
            m_x2 = m_x1 + ri.Width
            m_y2 = m_y1 + ri.Height
        End Set
    End Property

    ''' <summary>
    ''' The one table object that StartTable, EndTable, TableCellsSetting and CalcTable all work on.
    ''' </summary>
    Private WithEvents CurrentTableRO As RenderTable

    ''' <summary>
    ''' Builds the table from Value, measures it and throws it away. Because it clears
    ''' CurrentTableRO and sets m_TableStarted to False, a table begun with StartTable and not yet
    ''' ended is cleared by this call.
    ''' </summary>
    <PropName("CalcTable"), Browsable(False), _
     DescriptionAttribute("Calculates the size of a table, in twips, and returns results in TextWid, TextHei, X1, Y1, X2, and Y1.")> _
    Public WriteOnly Property CalcTable() As String
        Set(ByVal Value As String)
            Dim ri As MeasureInfo
            Dim strs As String()
            ' Splits into at most two parts at the first row separator. With separators '|' and
            ' ';', "a|b;c|d;e|f" gives "a|b" and "c|d;e|f". A Value with no row separator yields
            ' one part, and strs(1) then throws.
            strs = Value.Split(CType(CType(m_TableSepRow, String), Char()), 2)
            ' The flag is raised so AddTable builds into CurrentTableRO as it would inside
            ' StartTable.
            m_TableStarted = True
            AddTable(strs(0), "", strs(1), Color.Empty, Color.Empty, False)
            ri = Doc.MeasureBlock(CurrentTableRO)
            ClearTable(CurrentTableRO, True)
            m_TableStarted = False
            m_x1 = m_curx
            m_y1 = m_cury
            m_x2 = m_x1 + ri.Width
            m_y2 = m_y1 + ri.Height
        End Set
    End Property

    <PropName("CalcText"), Browsable(False), DescriptionAttribute("Calculates the size of a string, in twips, and returns results in TextWid, TextHei, X1, Y1, X2, and Y1.")> _
    Public WriteOnly Property CalcText() As String
        Set(ByVal Value As String)
            Dim ri As MeasureInfo
            ' Measured as direct text with m_CurStyle. The two Nothing arguments leave the
            ' library's other measuring options at their defaults.
            ri = Doc.MeasureDirectText(Value, Nothing, Nothing, m_CurStyle)
            m_x1 = m_curx
            m_y1 = m_cury
            m_x2 = m_x1 + ri.Width
            m_y2 = m_y1 + ri.Height
        End Set
    End Property

    <DescriptionAttribute("Returns or sets whether multiple copies will be collated."), _
     DefaultValue(True), Browsable(False), PropName("Collate")> _
    Public Property Collate() As Boolean
        Get
            Return DocPreview.PrinterSettings.Collate
        End Get
        Set(ByVal Value As Boolean)
            DocPreview.PrinterSettings.Collate = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads and writes Doc.PageSettings, not the printer settings used by Collate and Copies.
    ''' </summary>
    <PropName("ColorMode"), Browsable(False), DefaultValue(2), _
    DescriptionAttribute("Returns or sets the color mode on color printers.")> _
    Public Property ColorMode() As ColorModeSettings
        Get
            If Doc.PageSettings.Color = True Then
                Return ColorModeSettings.cmColor
            Else
                Return ColorModeSettings.cmMonochrome
            End If
        End Get
        Set(ByVal Value As ColorModeSettings)
            ' Any value other than cmColor, including unknown ones, switches to monochrome.
            If Value = ColorModeSettings.cmColor Then
                Doc.PageSettings.Color = True
            Else
                Doc.PageSettings.Color = False
            End If
        End Set
    End Property


    <DefaultValue(1), CategoryAttribute("Layout"), PropName("Columns"), _
     Browsable(True), DescriptionAttribute("Returns or sets the number of columns on a page.")> _
    Public Property Columns() As Integer
        Get
            Return Doc.ColumnCount
        End Get
        Set(ByVal Value As Integer)
            Doc.ColumnCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Spacing is held as a unit string; reading returns it in that form.
    ''' </summary>
    <DefaultValue("180tw"), CategoryAttribute("Layout"), PropName("ColumnSpacing"), _
     Browsable(True), DescriptionAttribute("Returns or sets the spacing between columns, in twips."), _
     TypeConverterAttribute(GetType(C1ObjectConverter))> _
    Public Property ColumnSpacing() As Object
        Get
            Return Doc.ColumnSpacingUnit.UnitValue
        End Get
        Set(ByVal Value As Object)
            Doc.ColumnSpacingUnit.UnitValue = CStr(Value)
            ' After parsing, the numeric value is rounded to two decimals in its own unit, so
            ' 1.23456 becomes 1.23.
            Doc.ColumnSpacingUnit.Value = Math.Round(Doc.ColumnSpacingUnit.Value, 2)
        End Set
    End Property

    <PropName("Copies"), Browsable(False), DefaultValue(1), DescriptionAttribute("Returns or sets the number of copies to print.")> _
    Public Property Copies() As Integer
        Get
            Return DocPreview.PrinterSettings.Copies
        End Get
        Set(ByVal Value As Integer)
            ' PrinterSettings.Copies is a Short, so the Integer is narrowed with CShort.
            DocPreview.PrinterSettings.Copies = CShort(Value)
        End Set
    End Property

    <PropName("CurrentColumn"), Browsable(False), DescriptionAttribute("Returns the number of the column being printed."), DefaultValue(0)> _
    Public Property CurrentColumn() As Integer
        Get
            ' Doc.CurrentColumn is zero-based; the property shows it one-based.
            Return Doc.CurrentColumn + 1
        End Get
        Set(ByVal Value As Integer)
            ' Each pass calls NewColumn until the one-based column matches Value. A Value
            ' outside 1 to the column count, or equal to the current column, does nothing.
            While (Doc.CurrentColumn + 1) <> Value AndAlso Value >= 1 AndAlso Value <= Doc.ColumnCount
                Doc.NewColumn()
            End While
        End Set
    End Property

    ''' <summary>
    ''' Reading always returns 0 and assignments are discarded; it is kept out of designer
    ''' serialization.
    ''' </summary>
    <DescriptionAttribute("Returns the number of the line being printed."), Browsable(False), PropName("CurrentLine"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentLine() As Integer
        Get
            Return 0
        End Get
        Set(ByVal Value As Integer)
        End Set
    End Property

    <PropName("CurrentPage"), DescriptionAttribute("Returns the number of the page being printed."), Browsable(False)> _
    Public ReadOnly Property CurrentPage() As Integer
        Get
            ' Returned as the library reports it, with no base adjustment as CurrentColumn has.
            Return Doc.CurrentPage
        End Get
    End Property

    <DescriptionAttribute("Returns or sets the horizontal position of the cursor, in twips from the left of the page."), _
     Browsable(False), PropName("CurrentX"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentX() As Object
        Get
            Return m_curx
        End Get
        Set(ByVal Value As Object)
            ' Stored exactly as given, with no unit conversion. The Calc* properties then use it
            ' as the left edge of their result box.
            m_curx = Value
        End Set
    End Property

    <PropName("CurrentY"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(False), DescriptionAttribute("Returns or sets the vertical position of the cursor, in twips from the left of the page.")> _
    Public Property CurrentY() As Object
        Get
            Return m_cury
        End Get
        Set(ByVal Value As Object)
            Dim dblLineFeedGap As Double
            ' You can use this to get to a specific y value on the current page. 
            m_cury = Value

            ' We are not changing the place of the pointer from one page to 
            ' another page. If this happens we need to do more work to start at the top. 
            dblLineFeedGap = ObjectToTw(m_cury) - Doc.LastRenderedInfo.RenderedArea.Bottom
            ' The flow only ever moves down. With a target of 2000 and a last rendered bottom of
            ' 1500, an empty text block is rendered with the gap of 500. A target at or above that
            ' bottom renders nothing and changes only m_cury.
            If dblLineFeedGap > 0 Then Me.Doc.RenderBlockText("", Nothing, dblLineFeedGap, Nothing)
        End Set

    End Property

    ''' <summary>
    ''' Reading returns False and assignments are discarded.
    ''' </summary>
    <DefaultValue(False), PropName("DefaultDevice"), CategoryAttribute("Behavior"), _
     DescriptionAttribute("Returns or sets whether device changes affect the Windows default settings."), _
     Browsable(True)> _
    Public Property DefaultDevice() As Boolean
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    <DescriptionAttribute("Returns or sets the name of the current printer."), Browsable(False), PropName("Device")> _
    Public Property Device() As String
        Get
            Return DocPreview.PrinterSettings.PrinterName
        End Get
        Set(ByVal Value As String)
            ' Changes the printer that DocPreview uses for later printing.
            DocPreview.PrinterSettings.PrinterName = Value
        End Set
    End Property
    Public ReadOnly Property Devices(ByVal idx As Integer) As String
        Get
            ' idx indexes the list of installed printers, so a value outside 0 to the count minus
            ' one throws.
            Return System.Drawing.Printing.PrinterSettings.InstalledPrinters(idx)
        End Get
    End Property

    <PropName("DocName"), Browsable(False), DefaultValue(""), _
     DescriptionAttribute("Returns or sets the name of the current document (alias for FileName).")> _
    Public Property DocName() As String
        Get
            Return Doc.DocumentName
        End Get
        Set(ByVal Value As String)
            ' The abort form's document label is updated too, so the name stays in step with
            ' Doc.DocumentName.
            Doc.DocumentName = Value
            m_AbortWindow.lblDocName.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' idx is not used; every index gives the current printer name.
    ''' </summary>
    <CategoryAttribute("Behavior"), PropName("Driver"), Browsable(False), DefaultValue("")> _
    Public ReadOnly Property Driver(ByVal idx As Integer) As String
        Get
            ' since there is no property that specifies the driver.
            Return Me.DocPreview.PrinterSettings.PrinterName
        End Get
    End Property

    ''' <summary>
    ''' idx is not used. The four duplex modes map one-to-one in both directions, and the setter
    ''' ignores any value outside the four.
    ''' </summary>
    <DescriptionAttribute("Returns or sets whether printing is done on one side of the page or two."), _
    CategoryAttribute("Behavior"), Browsable(False), DefaultValue(DuplexSettings.dupDefault), PropName("Duplex")> _
    Public Property Duplex(ByVal idx As Integer) As DuplexSettings
        Get
            Select Case DocPreview.PrinterSettings.Duplex
                Case System.Drawing.Printing.Duplex.Default : Return DuplexSettings.dupDefault
                Case System.Drawing.Printing.Duplex.Simplex : Return DuplexSettings.dupSimplex
                Case System.Drawing.Printing.Duplex.Vertical : Return DuplexSettings.dupVertical
                Case System.Drawing.Printing.Duplex.Horizontal : Return DuplexSettings.dupHorizontal
            End Select
        End Get
        Set(ByVal Value As DuplexSettings)
            Select Case Value
                Case DuplexSettings.dupDefault
                    DocPreview.PrinterSettings.Duplex = System.Drawing.Printing.Duplex.Default
                Case DuplexSettings.dupSimplex
                    DocPreview.PrinterSettings.Duplex = System.Drawing.Printing.Duplex.Simplex
                Case DuplexSettings.dupVertical
                    DocPreview.PrinterSettings.Duplex = System.Drawing.Printing.Duplex.Vertical
                Case DuplexSettings.dupHorizontal
                    DocPreview.PrinterSettings.Duplex = System.Drawing.Printing.Duplex.Horizontal
            End Select
        End Set
    End Property

End Class
