' Builds, ends, loads, saves, prints and exports the print document held in Doc, and shows it in
' DocPreview. StartDoc fits the page header and footer and opens Doc. The drawing calls (TextBox,
' AddTable, StartTag, NewPage, NewColumn) first pass through CheckOpenState. EndDoc closes Doc,
' shows the navigation bar only if StartTag added an outline entry, and may export HTML.
' m_ReadyState records the current phase, and StartOverlay and EndOverlay save and restore it
' around drawing on one page's overlay layer. Tables are built in the single shared RenderTable
' CurrentTableRO from a format string plus a body string or 2-D array, then rendered and emptied
' unless m_TableStarted is set.
Imports System.IO

Imports C1.Win.C1PrintPreview
Imports C1.C1PrintDocument
Imports C1.C1PrintDocument.Export
Imports C1.C1PrintDocument.DocEngine.Src
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class FenreVia
    Inherits System.Windows.Forms.UserControl

#Region " Events "

    ''' <summary>
    ''' These events are raised by the methods below, except OnNewPage; only OnNewPage is public, so
    ''' only it can be handled from outside the class.
    ''' </summary>
    Private Event AfterFooter As AfterFooterEventHandler
    Private Event AfterHeader As AfterHeaderEventHandler
    Private Event BeforeFooter As BeforeFooterEventHandler
    Private Event BeforeHeader As BeforeHeaderEventHandler
    Private Event OnEndDoc As OnEndDocEventHandler
    Private Event OnStartDoc As OnStartDocEventHandler
    Private Event OnNewColumn As OnNewColumnEventHandler
    Public Event OnNewPage As OnNewPageEventHandler
    Private Event ResetDC As ResetDCEventHandler

#End Region

#Region " Variables "

    ' interim variables:
    Friend m_TableBorder As FenreVia.TableBorderSettings
    ''' <summary>
    ''' Table line widths; SetupTable falls back to PenWidth when a Value is zero. m_TablePen covers
    ''' the header/body rule and inner lines, m_TablePenLR the outer left and right, and
    ''' m_TablePenTB the outer top and bottom lines.
    ''' </summary>
    Friend m_TablePen As Unit
    Friend m_TablePenLR As Unit
    Friend m_TablePenTB As Unit
    ''' <summary>
    ''' Characters that split columns and rows in the table format, header and body strings.
    ''' </summary>
    Friend m_TableSepCol As Char
    Friend m_TableSepRow As Char
    ''' <summary>
    ''' While True, AddTableInternal keeps CurrentTableRO unrendered so later append calls add rows
    ''' to it and reuse its columns.
    ''' </summary>
    Friend m_TableStarted As Boolean
    Friend m_TagStarted As Boolean
    ''' <summary>
    ''' TextBox sets this True when it only measures text and False when it renders.
    ''' </summary>
    Friend m_Measuring As Boolean
    ''' <summary>
    ''' A non-empty value makes EndDoc export the finished document to this file.
    ''' </summary>
    Friend m_ExportFile As String
    ''' <summary>
    ''' Reset by StartDoc, set by StartTag and read by EndDoc for navigation bar visibility.
    ''' </summary>
    Friend _hasOutlineTag As Boolean
    ''' <summary>
    ''' Texts handed to MakeHeader by StartDoc for the page header and footer.
    ''' </summary>
    Friend m_footertext, m_headertext As String

#End Region

#Region " Methods "

    ''' <summary>
    ''' Doc.EndDoc runs first, so the OnEndDoc handlers and the export both see the complete page
    ''' set.
    ''' </summary>
    Public Sub EndDoc()
        Doc.EndDoc()

        ' raise event:
        RaiseEvent OnEndDoc()

        ' DocUI uses Outline presence for its TOC, so:
        DocPreview.NavigationBar.Visible = _hasOutlineTag
        ' also no TOC page for Thmbs control
        DocPreview.NavigationBar.ThumbnailsView.Visible = False

        ' export:
        If m_ExportFile > "" Then
            ' An RTF export throws; every other format goes through the HTML exporter.
            If ExportFormat = ExportFormatSettings.vpxRTF Then
                Throw New NotImplementedException()
            Else
                ' The exporter writes straight to m_ExportFile without an options dialog and then
                ' opens the result in the browser.
                Dim he As New Export.HtmlExporter
                he.OutputFileName = m_ExportFile
                he.ShowOptions = False
                he.PreviewInBrowser = True
                ' Plain HTML keeps the exporter defaults; the DHTML formats add page links, and
                ' the paged formats write one page per file.
                Select Case ExportFormat
                    Case ExportFormatSettings.vpxPlainHTML
                    Case ExportFormatSettings.vpxDHTML
                        he.GeneratePageLinks = True
                    Case ExportFormatSettings.vpxPagedHTML
                        he.PagePerFile = True
                    Case ExportFormatSettings.vpxPagedDHTML
                        he.PagePerFile = True
                        he.GeneratePageLinks = True
                End Select
                he.ExportNavBar = ExportNavBar(0)
                he.LinksLocation = Export.HtmlExporter.LinksLocations.Bottom
                he.Document = Doc
                he.Export()
            End If
        End If

        ' If the export throws, this line is skipped and the state stays as it was.
        m_ReadyState = ReadyStateSettings.vpstReady
    End Sub

    ''' <summary>
    ''' Restores the main layer and the state that StartOverlay saved. The saved value is then reset
    ''' to open, so a later EndOverlay without a StartOverlay leaves the control open.
    ''' </summary>
    Public Sub EndOverlay()
        CheckOpenState()
        Doc.PageLayer = C1.C1PrintDocument.DocumentPageLayerEnum.MainLayer
        Doc.DirectPage = 0
        m_ReadyState = m_StateBeforeOverlay
        m_StateBeforeOverlay = ReadyStateSettings.vpstOpen
    End Sub

    ''' <summary>
    ''' Only clears the flag; the outline entry was already added by StartTag.
    ''' </summary>
    Public Sub EndTag()
        CheckOpenState()

        ' clear property:
        m_TagStarted = False
    End Sub

    ''' <summary>
    ''' The margins are relative to Doc's body area: the left and top are zero, and the right and
    ''' bottom are its width and height.
    ''' </summary>
    Public Sub GetMargins()
        ' load properties:
        X1 = 0
        X2 = Doc.BodyAreaSize.Width
        Y1 = 0
        Y2 = Doc.BodyAreaSize.Height
    End Sub

    ''' <summary>
    ''' Refuses while a document is still open (between StartDoc and EndDoc).
    ''' </summary>
    Public Sub KillDoc()
        If m_ReadyState = ReadyStateSettings.vpstOpen Then
            Throw New InvalidOperationException()
        End If
        Doc.KillDoc()
    End Sub

    ''' <summary>
    ''' If Doc.Load throws, m_ReadyState stays at vpstLoading.
    ''' </summary>
    Public Sub LoadDoc(ByVal FileName As String, Optional ByVal Append As Boolean = False)
        ' keep state:
        m_ReadyState = ReadyStateSettings.vpstLoading

        ' here we ignore Append parameter

        ' like a saved format independed text:
        Doc.Load(FileName)

        ' saved state:
        m_ReadyState = ReadyStateSettings.vpstReady
    End Sub

    ''' <summary>
    ''' Renders a text file as one block per line. It calls Doc.StartDoc and Doc.EndDoc directly, so
    ''' the header, footer, events and export of this control's StartDoc and EndDoc do not run, and
    ''' m_ReadyState is left at vpstLoading.
    ''' </summary>
    Public Function LoadFile(ByVal fileName As String) As Boolean
        ' keep state:
        m_ReadyState = ReadyStateSettings.vpstLoading

        ' open file:
        Dim sr As New System.IO.StreamReader(fileName, True)

        ' parse file:
        Doc.StartDoc()
        Dim line As String
        Do
            line = sr.ReadLine()
            ' ReadLine returns Nothing only at the end of the stream; a blank line comes back as
            ' an empty string and is still rendered as a block.
            If line Is Nothing Then
                Exit Do
            End If

            Doc.RenderBlockText(line)
        Loop

        ' close file:
        sr.Close()
        Doc.EndDoc()

        ' Returns True whenever it completes; a missing or unreadable file throws instead.
        Return True
    End Function

    ''' <summary>
    ''' ResetDC is raised before the page break, so handlers restore page attributes before the new
    ''' page is started.
    ''' </summary>
    Public Sub NewPage()
        CheckOpenState()

        ' reset page-level attributes:
        RaiseEvent ResetDC()

        ' new page (Doc_NewPageStarted draws its borders and raises OnNewPage):
        Doc.NewPage()
    End Sub

    ''' <summary>
    ''' The column break is made first, so OnNewColumn handlers draw into the new column.
    ''' </summary>
    Public Sub NewColumn()
        CheckOpenState()

        Doc.NewColumn()

        ' execute user event:
        RaiseEvent OnNewColumn()
    End Sub

    ''' <summary>
    ''' Takes page coordinates in x and y and returns client coordinates in them. It finds the page
    ''' index under the point, maps the point through DocumentPageToClient, and converts the pixel
    ''' result to twips (1440 per inch).
    ''' </summary>
    Public Sub PageToClient(ByRef x As Single, ByRef y As Single)
        With DocPreview.PreviewPane
            Dim index As Integer = DocPreview.PreviewPane.PageIdxAtPoint(CInt(x), CInt(y))

            Dim pt As Point = .DocumentPageToClient(index, New PointF(x, y))

            x = LengthUnit.Convert(pt.X, LengthUnit.Units.Pixel, LengthUnit.Units.Twips)
            y = LengthUnit.Convert(pt.Y, LengthUnit.Units.Pixel, LengthUnit.Units.Twips)
        End With
    End Sub

    ''' <summary>
    ''' Returns Integer, so Boolean results convert to -1 for True and 0 for False. The page setup
    ''' case and every unmatched type return 0.
    ''' </summary>
    Public Function PrintDialog(ByVal DialogType As FenreVia.DialogType) As Integer
        Select Case DialogType
            Case FenreVia.DialogType.pdPageSetup
                DocPreview.PageSetup()
                ' Copies the settings chosen in the page setup dialog into Doc so later layout
                ' uses them.
                Doc.PageSettings = DocPreview.PageSettings

            Case FenreVia.DialogType.pdPrint, FenreVia.DialogType.pdPrint
                ' The dialog is given the preview's PrinterSettings, so the printer and range
                ' chosen there are what the pdGet cases read back.
                Dim prnD As New System.Windows.Forms.PrintDialog
                prnD.PrinterSettings = DocPreview.PrinterSettings
                Return prnD.ShowDialog() = DialogResult.OK

            ' These cases only read the preview's current printer settings, e.g. pdGetFromPage
            ' returns 2 after a range of pages 2-5 was picked.
            Case FenreVia.DialogType.pdGetFromPage
                Return DocPreview.PrinterSettings.FromPage

            Case FenreVia.DialogType.pdGetToPage
                Return DocPreview.PrinterSettings.ToPage

            Case FenreVia.DialogType.pdGetToFile
                Return DocPreview.PrinterSettings.PrintToFile

            Case Else     'All Legacied DialogType s
                ' do nothing
        End Select
    End Function

    ''' <summary>
    ''' A toPage of -1 means the last page: with 8 pages the range becomes fromPage through 8.
    ''' fromPage is converted with CInt, so a numeric string such as "3" is accepted.
    ''' </summary>
    Public Function PrintDoc(Optional ByVal choose As Boolean = False, Optional ByVal fromPage As Object = 1, Optional ByVal toPage As Integer = -1) As Integer
        If toPage = -1 Then
            toPage = Doc.PageCount
        End If

        ' show abort window:
        ShowAbortWindow()
        ' The state stays vpstPrinting after returning; nothing here resets it.
        m_ReadyState = ReadyStateSettings.vpstPrinting

        Try
            If TypeOf fromPage Is String Then
                ' print range conversion?
                Return DocPreview.Print(choose, CInt(fromPage), toPage)
            End If

            Return DocPreview.Print(choose, CInt(fromPage), toPage)
        Finally
            ' Runs even when printing throws, so the abort window is never left showing.
            HideAbortWindow()
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds Doc from the text file and prints every page, offering the print dialog when choose
    ''' is True.
    ''' </summary>
    Public Function PrintFile(ByVal fileName As String, Optional ByVal choose As Boolean = False) As Boolean
        ' open file:
        If LoadFile(fileName) = False Then
            Return False
        End If

        ' print:
        Return PrintDoc(choose)
    End Function

    Public Sub SaveDoc(ByVal FileName As String, Optional ByVal Compress As Boolean = False, Optional ByVal FromPage As Object = 1, Optional ByVal ToPage As Object = -1)
        ' whole doc:
        If ToPage = -1 Then
            ' A ToPage of -1 is replaced by Doc's page count, e.g. 8 for an eight-page document.
            ToPage = Doc.PageCount
        End If

        ' finish doc, since there is no physical end of saving file as with printing:
        If m_ReadyState = ReadyStateSettings.vpstOpen Then
            ' An open document must be finished before saving; this also runs EndDoc's event,
            ' navigation bar setup and any pending export.
            EndDoc()
        End If

        ' remember state:
        m_ReadyState = ReadyStateSettings.vpstSaving

        ' like a saved format independed text:
        Doc.Save(FileName)

        ' saved state:
        m_ReadyState = ReadyStateSettings.vpstReady
    End Sub

    Public Sub ScrollIntoView(ByVal [Left] As Object, ByVal [Top] As Object, Optional ByVal Right As Object = -1, Optional ByVal Bottom As Object = -1)
        With DocPreview.PreviewPane
            .FindDrawelAtPoint([Left], [Top])
        End With
    End Sub

    ''' <summary>
    ''' Each part is built between its Before and After events, and both are built before
    ''' Doc.StartDoc so the first page already carries them. MakeHeader's second argument is True
    ''' for the header and False for the footer.
    ''' </summary>
    Public Sub StartDoc()
        ' hopefully no events:
        RaiseEvent BeforeHeader()
        Doc.PageHeader.RenderObject = _
            MakeHeader(m_headertext, True)
        RaiseEvent AfterHeader()

        RaiseEvent BeforeFooter()
        Doc.PageFooter.RenderObject = _
            MakeHeader(m_footertext, False)
        RaiseEvent AfterFooter()
        ' Cleared here so outline entries from an earlier document do not turn on the navigation
        ' bar for this one.
        _hasOutlineTag = False
        Doc.StartDoc()

        ' save state:
        m_ReadyState = ReadyStateSettings.vpstOpen

        ' raise event:
        RaiseEvent OnStartDoc()
    End Sub

    Public Sub StartOverlay(ByVal page As Integer, Optional ByVal keepOld As Object = Nothing)
        ' A finished document (after EndDoc, LoadDoc, LoadFile or PrintDoc) takes an overlay too:
        ' it is open for drawing until EndOverlay. With no document, CheckOpenState throws.
        If m_ReadyState = ReadyStateSettings.vpstEmpty Then CheckOpenState()
        ' Everything rendered until EndOverlay goes to the overlay layer of that page; EndOverlay
        ' switches back to the main layer of the current page and to the state before.
        Doc.DirectPage = page
        ' Saved before being overwritten; a second StartOverlay before EndOverlay would save
        ' vpstOpen in place of the earlier state.
        m_StateBeforeOverlay = m_ReadyState
        m_ReadyState = ReadyStateSettings.vpstOpen
        Doc.PageLayer = C1.C1PrintDocument.DocumentPageLayerEnum.OverlayLayer
    End Sub

    Public Sub StartTag(ByVal Text As String, Optional ByVal Left As Object = Nothing, Optional ByVal Top As Object = Nothing, Optional ByVal Right As Object = Nothing, Optional ByVal Bottom As Object = Nothing)
        CheckOpenState()

        ' remember state:
        m_TagStarted = True

        ' add bookmark; a text "N|title" puts the title at outline level N, any other text at level 1:
        Dim level As Integer = 1
        ' Like "#|*" matches one digit followed by "|": "2|Results" adds "Results" at level 2,
        ' while "12|Results" does not match and is added whole at level 1.
        If Text Like "#|*" Then level = CInt(Text.Substring(0, 1)) : Text = Text.Substring(2)
        Doc.AddOutlineEntry(level, Text)
        ' EndDoc shows the navigation bar only when at least one outline entry has been added.
        _hasOutlineTag = True
    End Sub

    ''' <summary>
    ''' With Calc False the text is rendered at X, Y in a Width by Height box using Doc.Style, and
    ''' RefreshCoords takes the rendered object. With Calc True the text is only put into
    ''' CurrentTextRO and nothing is drawn.
    ''' </summary>
    Public Sub TextBox(ByVal Text As String, ByVal X As Object, ByVal Y As Object, ByVal Width As Object, ByVal Height As Object, Optional ByVal Wrap As Boolean = True, Optional ByVal Calc As Boolean = False, Optional ByVal Shade As Boolean = False)
        ' must open:
        CheckOpenState()

        If Calc = False Then
            ' output:
            m_Measuring = False
            RefreshCoords(Doc.RenderDirectText(X, Y, Text, Width, Height, Doc.Style), True)
        Else
            ' measure:
            m_Measuring = True

            CurrentTextRO.Text = Text
            ' we don't update X2 and Y2 properties until we know exact placement
        End If
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Removes the outer borders and the inner grid lines of a style, so SetupTable starts from no
    ''' lines at all.
    ''' </summary>
    Private Sub ClearStyleBorders(ByVal style As C1.C1PrintDocument.C1DocStyle)
        With style
            .Borders.AllEmpty = True
            .BorderTableHorz.Empty = True
            .BorderTableVert.Empty = True
        End With
    End Sub

    ''' <summary>
    ''' The header rows repeat on every page a table spans, but the footer rows do not.
    ''' </summary>
    Private Sub SetupTable( _
 ByVal table As C1.C1PrintDocument.RenderTable, _
 Optional ByVal tableBorder As FenreVia.TableBorderSettings = FenreVia.TableBorderSettings.tbNone _
)
        With table
            ' by default, Header repeats, and Footer repeats for column sections.
            ' change those defaults and ignore HeadRep for Footer row:
            .Header.Reprint = True
            .Footer.Reprint = False

            ' interim variables:
            Dim ltb, lbb, [lib], lob As LineDef
            ' Each line falls back to PenWidth when its table pen is zero, e.g. a zero
            ' m_TablePenTB gives PenWidth for ltb. ltb draws the outer top and bottom, lob the
            ' outer sides, lbb the header/body rule and inner rows, and lib the inner columns.
            If m_TablePenTB.Value = 0 Then
                ltb = New LineDef(PenColor, UnitToPt(PenWidth))
            Else
                ltb = New LineDef(PenColor, UnitToPt(m_TablePenTB))
            End If
            If m_TablePenLR.Value = 0 Then
                lob = New LineDef(PenColor, UnitToPt(PenWidth))
            Else
                lob = New LineDef(PenColor, UnitToPt(m_TablePenLR))
            End If
            If m_TablePen.Value = 0 Then
                lbb = New LineDef(PenColor, UnitToPt(PenWidth))
                [lib] = New LineDef(PenColor, UnitToPt(PenWidth))
            Else
                lbb = New LineDef(PenColor, UnitToPt(m_TablePen))
                [lib] = New LineDef(PenColor, UnitToPt(m_TablePen))
            End If

            ' customize table per tableBorder
            ClearStyleBorders(.Style)
            ClearStyleBorders(.StyleTableCell)
            ClearStyleBorders(.Body.Style)
            ClearStyleBorders(.Body.StyleTableCell)
            ClearStyleBorders(.Header.Style)
            ClearStyleBorders(.Header.StyleTableCell)

            ' All six styles were cleared first, so each case below is the full line set; tbNone
            ' leaves none. For example, tbBox draws the header and body top and bottom lines plus
            ' the outer sides, with no inner grid.
            Select Case tableBorder
                Case FenreVia.TableBorderSettings.tbNone
                Case FenreVia.TableBorderSettings.tbBottom
                    .Body.Style.Borders.Top = lbb
                    .Body.Style.Borders.Bottom = ltb
                Case FenreVia.TableBorderSettings.tbTop
                    .Header.Style.Borders.Top = ltb
                    .Header.Style.Borders.Bottom = ltb
                    .Body.Style.Borders.Top = lbb
                Case FenreVia.TableBorderSettings.tbTopBottom
                    .Header.Style.Borders.Top = ltb
                    .Header.Style.Borders.Bottom = ltb
                    .Body.Style.Borders.Top = lbb
                    .Body.Style.Borders.Bottom = ltb
                Case FenreVia.TableBorderSettings.tbBox
                    .Header.Style.Borders.Top = ltb
                    .Header.Style.Borders.Bottom = ltb
                    .Body.Style.Borders.Top = lbb
                    .Body.Style.Borders.Bottom = ltb
                    .Style.Borders.Left = lob
                    .Style.Borders.Right = lob
                Case FenreVia.TableBorderSettings.tbColumns
                    .StyleTableCell.BorderTableVert = [lib]
                Case FenreVia.TableBorderSettings.tbColTopBottom
                    .Header.Style.Borders.Top = ltb
                    .Body.Style.Borders.Top = lbb
                    .Body.Style.Borders.Bottom = ltb
                    .StyleTableCell.BorderTableVert = [lib]
                Case FenreVia.TableBorderSettings.tbAll
                    .Header.Style.Borders.Top = ltb
                    .Header.Style.Borders.Bottom = ltb
                    .Body.Style.Borders.Top = lbb
                    .Body.Style.Borders.Bottom = ltb
                    .StyleTableCell.BorderTableHorz = lbb
                    .StyleTableCell.BorderTableVert = [lib]
                    .Style.Borders.Left = lob
                    .Style.Borders.Right = lob
                Case FenreVia.TableBorderSettings.tbBoxRows
                    .Header.Style.Borders.Top = ltb
                    .Body.Style.Borders.Top = lbb
                    .Body.Style.Borders.Bottom = ltb
                    .StyleTableCell.BorderTableHorz = lbb
                    .Style.Borders.Left = lob
                    .Style.Borders.Right = lob
                Case FenreVia.TableBorderSettings.tbBoxColumns
                    .Header.Style.Borders.Top = ltb
                    .Body.Style.Borders.Top = lbb
                    .Body.Style.Borders.Bottom = ltb
                    .StyleTableCell.BorderTableVert = [lib]
                    .Style.Borders.Left = lob
                    .Style.Borders.Right = lob
                Case FenreVia.TableBorderSettings.tbBelowHeader
                    .Body.Style.Borders.Top = lbb
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Empties the shared table after it is rendered so the next call starts from no rows, and also
    ''' from no columns when columns is True.
    ''' </summary>
    Private Sub ClearTable(ByVal table As C1.C1PrintDocument.RenderTable, ByVal columns As Boolean)
        With table
            ' remove rows so there is just one row per table
            .Header.Rows.Clear()
            .Body.Rows.Clear()
            .Footer.Rows.Clear()

            If columns Then
                .Columns.Clear()
            End If
        End With
    End Sub

    ''' <summary>
    ''' The array and string overloads both forward to AddTableInternal, which chooses how to fill
    ''' the body by the runtime type of body.
    ''' </summary>
    Public Function AddTableArray( _
 ByVal format As String, _
 ByVal header As String, _
 ByVal body As Object(,), _
 Optional ByVal headerShade As System.Drawing.Color = Nothing, _
 Optional ByVal bodyShade As System.Drawing.Color = Nothing, _
 Optional ByVal append As Boolean = False _
) As C1.C1PrintDocument.RenderTable
        Return Me.AddTableInternal(format, header, body, headerShade, bodyShade, append)
    End Function

    ''' <summary>
    ''' The default empty body produces one body row with one empty cell.
    ''' </summary>
    Public Function AddTable( _
 ByVal format As String, _
 ByVal header As String, _
 Optional ByVal body As String = "", _
 Optional ByVal headerShade As System.Drawing.Color = Nothing, _
 Optional ByVal bodyShade As System.Drawing.Color = Nothing, _
 Optional ByVal append As Boolean = False _
) As C1.C1PrintDocument.RenderTable
        Return Me.AddTableInternal(format, header, body, headerShade, bodyShade, append)
    End Function

    Public Function AddTableInternal( _
 ByVal format As String, _
 ByVal header As String, _
 ByVal body As Object, _
 ByVal headerShade As System.Drawing.Color, _
 ByVal bodyShade As System.Drawing.Color, _
 Optional ByVal append As Boolean = False _
) As C1.C1PrintDocument.RenderTable
        ' The same CurrentTableRO instance is reused by every call, and while m_TableStarted is
        ' set it keeps its contents between calls.
        Dim table As C1.C1PrintDocument.RenderTable = CurrentTableRO
        With table

            ' parse format.ugly.
            ' format may look like this:
            '    <2000|>2000|<2000|
            '    <20%|=50%|^30%|

            If append = True And m_TableStarted Then
                ' columns should be defined by now
            Else
                Dim iCol As Integer = 0
                Dim colWidth As String = ""
                ' Column 0 exists before any format character is read, and each column separator
                ' closes the current column and opens the next. For "<20%|^30%", column 0 is
                ' left-aligned with width "20%" and column 1 is centred with width "30%".
                .Columns.Add()
                ' default:
                .Columns(iCol).AutoWidth = True
                ' and according to the border style
                Dim drawContentVerticalLines As Boolean = False Or _
                  m_TableBorder = FenreVia.TableBorderSettings.tbBoxColumns Or _
                  m_TableBorder = FenreVia.TableBorderSettings.tbColTopBottom Or _
                  m_TableBorder = FenreVia.TableBorderSettings.tbColumns Or _
                  m_TableBorder = FenreVia.TableBorderSettings.tbAll

                ' A "!" makes the next separator keep the vertical line of the column it opens,
                ' even when the border style does not draw content lines. Column 0 is never
                ' affected.
                Dim carryVerticalLine As Boolean = False
                For Each fm As Char In format
                    ' Any character that is not a separator or an alignment code is collected into
                    ' the current column's width text.
                    Select Case fm
                        Case m_TableSepCol
                            ' finish previous col:
                            If colWidth <> "" Then
                                .AutoWidth = False
                                .Columns(iCol).AutoWidth = False
                                .Columns(iCol).WidthUnit.UnitValue = colWidth
                            End If
                            ' begin col:
                            colWidth = ""
                            iCol = iCol + 1
                            .Columns.Add()
                            ' no vertical line unless requested
                            .Columns(iCol).StyleTableCell.BorderTableVert.Empty = Not (carryVerticalLine Or drawContentVerticalLines)
                            carryVerticalLine = False
                            ' default:
                            .Columns(iCol).AutoWidth = True
                        ' A row separator has no effect inside the format.
                        Case m_TableSepRow
                        Case "<"
                            .Columns(iCol).StyleTableCell.TextAlignHorz = AlignHorzEnum.Near
                        Case "^"
                            .Columns(iCol).StyleTableCell.TextAlignHorz = AlignHorzEnum.Center
                        Case ">"
                            .Columns(iCol).StyleTableCell.TextAlignHorz = AlignHorzEnum.Far
                        Case "="
                            .Columns(iCol).StyleTableCell.TextAlignHorz = AlignHorzEnum.Justified
                        Case "+"
                            .Columns(iCol).StyleTableCell.AlignChildrenVert = AlignVertEnum.Center
                        Case "_"
                            .Columns(iCol).StyleTableCell.AlignChildrenVert = AlignVertEnum.Bottom
                        Case "*"
                            ' "*" copies the document style's horizontal and vertical alignment
                            ' into the column.
                            .Columns(iCol).StyleTableCell.TextAlignHorz = Doc.Style.TextAlignHorz
                            .Columns(iCol).StyleTableCell.AlignChildrenVert = Doc.Style.TextAlignVert
                        Case "~"
                            .Columns(iCol).StyleTableCell.WordWrap = False

                        Case "!"
                            ' next table separator carries a vertical line
                            carryVerticalLine = True
                        Case Else
                            colWidth = colWidth & fm
                    End Select
                Next
                ' The last column has no closing separator, so its collected width is applied
                ' here.
                If colWidth <> "" Then
                    .AutoWidth = False
                    .Columns(iCol).AutoWidth = False
                    .Columns(iCol).WidthUnit.UnitValue = colWidth
                End If
            End If

            ' columns defined

            ' write header, if any:
            If append = False Then
                ' The header is only written for a new table, not an append. It is split like the
                ' format into one header row, and row separators are ignored.
                If Not header Is Nothing And header <> "" Then

                    With .Header
                        Dim col As Integer = 0
                        Dim row As Integer = 0

                        Dim val As Char
                        Dim s As String = ""

                        ' one header row:
                        .Rows.Add()
                        ' shade:
                        If headerShade.Equals(System.Drawing.Color.Empty) = False Then
                            ' An omitted headerShade is the default Color, which equals
                            ' Color.Empty, so no background colour is set.
                            .Rows(row).Style.BackColor = headerShade
                        End If

                        For Each val In header
                            Select Case val
                                Case m_TableSepCol
                                    .Cell(row, col).RenderText.Text = s
                                    col = col + 1
                                    s = ""
                                Case m_TableSepRow
                                Case Else
                                    s = s & val
                            End Select
                        Next
                        ' The text after the last separator fills the final cell: "Name|Qty" gives
                        ' cell 0 "Name" and cell 1 "Qty".
                        .Cell(row, col).RenderText.Text = s
                    End With
                End If
            End If

            ' A String body is split on the separators; any other value goes to the array filler.
            If TypeOf body Is String Then
                FillTableBodyFromString(table, bodyShade, append, CStr(body))
            Else
                FillTableBodyFromArray(table, bodyShade, append, body)
            End If
        End With

        ' output:
        If m_TableStarted = False Then
            ' output block:
            CheckOpenState()

            ' Renders the table as a block, then clears its rows and columns so the next AddTable
            ' builds a fresh table.
            RefreshCoords(Doc.RenderBlock(table), False)
            ClearTable(table, True)
        End If
        Return table
    End Function


    ''' <summary>
    ''' A new row starts only when a column separator follows a row separator. With "|" and ";",
    ''' "a|b;c|d" fills row 0 with a and b, and row 1 with c and d. Every written cell gets the
    ''' control's TextColor.
    ''' </summary>
    Private Sub FillTableBodyFromString( _
 ByVal table As C1.C1PrintDocument.RenderTable, _
 ByVal shade As System.Drawing.Color, _
 ByVal append As Boolean, _
 ByVal body As String _
)
        Dim crlf As Boolean
        Dim col, initialRow As Integer

        Dim val As Char
        Dim s As String

        With table.Body
            ' where are we?
            If append = False Then
                initialRow = 0
            Else
                ' When appending, the row count before adding is the index of the row added next,
                ' e.g. 3 existing rows means writing starts at row 3.
                initialRow = .Rows.Count
            End If

            col = 0
            s = ""
            crlf = False
            .Rows.Add()

            ' set default shade:
            If shade.IsEmpty = False Then
                .Rows(initialRow).Style.BackColor = shade
            End If

            For Each val In body
                Select Case val
                    Case m_TableSepCol
                        If crlf Then
                            ' col sep AFTER row sep means row sep must be ignored:
                            initialRow = initialRow + 1
                            col = 0
                            .Rows.Add()

                            ' honor shade:
                            If shade.IsEmpty = False Then
                                .Rows(initialRow).Style.BackColor = shade
                            End If
                            ' done it:
                            crlf = False
                        End If
                        .Cell(initialRow, col).RenderText.Text = s
                        .Cell(initialRow, col).StyleTableCell.TextColor = Me.TextColor
                        s = ""
                        col = col + 1
                    Case m_TableSepRow
                        crlf = True
                        ' finish this row:
                        .Cell(initialRow, col).RenderText.Text = s
                        .Cell(initialRow, col).StyleTableCell.TextColor = Me.TextColor
                        s = ""
                    Case Else
                        s = s & val
                End Select
            Next
            .Cell(initialRow, col).RenderText.Text = s
            .Cell(initialRow, col).StyleTableCell.TextColor = Me.TextColor
        End With
    End Sub

    ''' <summary>
    ''' The array is indexed (column, row) from zero. An arr(2, 1) gives 3 columns and 2 rows;
    ''' appended after 4 existing rows, it fills rows 4 and 5.
    ''' </summary>
    Private Sub FillTableBodyFromArray( _
 ByVal table As C1.C1PrintDocument.RenderTable, _
 ByVal shade As System.Drawing.Color, _
 ByVal append As Boolean, _
 ByVal arr(,) As Object _
)
        Dim col, endCol, row, endRow, initialRow As Integer
        Dim s As String

        With table.Body
            If append = False Then
                initialRow = 0
            Else
                initialRow = .Rows.Count
            End If

            endRow = initialRow + arr.GetUpperBound(1)
            endCol = arr.GetUpperBound(0)

            For row = initialRow To endRow
                .Rows.Add()
                ' honor shade:
                If shade.IsEmpty = False Then
                    .Rows(row).Style.BackColor = shade
                End If
                For col = 0 To endCol
                    ' A Nothing element leaves its cell empty; any other element is written using
                    ' its ToString text.
                    If Not (arr.GetValue(col, row - initialRow) Is Nothing) Then
                        s = arr.GetValue(col, row - initialRow).ToString
                        .Cell(row, col).RenderText.Text = s
                    End If
                Next
            Next
        End With
    End Sub

#End Region

End Class
