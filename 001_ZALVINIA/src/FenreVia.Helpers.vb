' Translates the control's printing settings to and from C1PrintDocument terms: image and text
' alignment enums, lengths held as strings or numbers, hundredths of an inch, header text with
' page placeholders, and paper bins. RecalcMargins turns the stored margin fields into page
' margins and header and footer band heights. MakeHeader then builds a three-column table sized to
' those bands, so margins should be recalculated before a header is built. DrawPageBorders reads
' the same band height and the body size to draw the lines chosen by the _b flags. ShowAbortWindow
' fills the progress window's labels from templates and places it before showing it.
Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports C1.C1PrintDocument
Imports C1.C1PrintDocument.Win32

Partial Public Class FenreVia
  Inherits System.Windows.Forms.UserControl

#Region " protected variables "
  ''' <summary>
  ''' Document that every helper below reads and writes; declared WithEvents so the class can handle
  ''' its events.
  ''' </summary>
  Friend WithEvents Doc As C1.C1PrintDocument.C1PrintDocument

  ''' <summary>
  ''' Cell style given to each header or footer table that MakeHeader builds.
  ''' </summary>
  Friend m_headerStyle As C1DocStyle

  Friend m_AbortWindow As AbortWin
  ''' <summary>
  ''' Page label template; ShowAbortWindow replaces its first "%d" with the current page number.
  ''' </summary>
  Friend m_ATextPage As String
  ''' <summary>
  ''' Device label template; ShowAbortWindow replaces its first "%s" with Device.
  ''' </summary>
  Friend m_ADevice As String
  ''' <summary>
  ''' When false, ShowAbortWindow still fills the labels and sets the position but does not show the
  ''' window.
  ''' </summary>
  Friend m_ShowAbortWin As Boolean
  ''' <summary>
  ''' Selects screen centering or centering over this control.
  ''' </summary>
  Friend m_AbortPos As AbortWindowPosSettings

  ''' <summary>
  ''' Margin and band positions, held as strings in the document's default unit and read through
  ''' CStr by RecalcMargins. m_header and m_footer give where the header and footer bands start, and
  ''' m_top and m_bottom give where the body starts and ends.
  ''' </summary>
  Friend m_footer As Object
  Friend m_header As Object
  Friend m_top As Object
  Friend m_bottom As Object
  Friend m_left As Object
  Friend m_right As Object
  ''' <summary>
  ''' Border flags read by DrawPageBorders; _btop and _bbottom also add a rule to the tables
  ''' MakeHeader builds.
  ''' </summary>
  Friend _btop As Boolean
  Friend _bbottom As Boolean
  Friend _bleft As Boolean
  Friend _bright As Boolean
  Friend _bmiddle As Boolean
#End Region

#Region " helpers "
  ''' <summary>
  ''' Builds the definition from fixed defaults (keep aspect ratio, no stretch, no tile, no best
  ''' fit) and then changes only what the case needs. Stretch and Tile leave AlignHorz and AlignVert
  ''' at the definition's defaults, and a value matching no case returns the defaults unchanged.
  ''' </summary>
  Private Function AlignToC1Doc(ByVal vspa As AlignSettings) As ImageAlignDef
    Dim c1a As New ImageAlignDef
    c1a.BestFit = False
    c1a.KeepAspectRatio = True
    c1a.StretchHorz = False
    c1a.StretchVert = False
    c1a.TileHorz = False
    c1a.TileVert = False
    Select Case vspa
      Case AlignSettings.vppaLeftTop
        c1a.AlignHorz = ImageAlignHorzEnum.Left
        c1a.AlignVert = ImageAlignVertEnum.Top
      Case AlignSettings.vppaCenterTop
        c1a.AlignHorz = ImageAlignHorzEnum.Center
        c1a.AlignVert = ImageAlignVertEnum.Top
      Case AlignSettings.vppaRightTop
        c1a.AlignHorz = ImageAlignHorzEnum.Right
        c1a.AlignVert = ImageAlignVertEnum.Top
      Case AlignSettings.vppaLeftBottom
        c1a.AlignHorz = ImageAlignHorzEnum.Left
        c1a.AlignVert = ImageAlignVertEnum.Bottom
      Case AlignSettings.vppaCenterBottom
        c1a.AlignHorz = ImageAlignHorzEnum.Center
        c1a.AlignVert = ImageAlignVertEnum.Bottom
      Case AlignSettings.vppaRightBottom
        c1a.AlignHorz = ImageAlignHorzEnum.Right
        c1a.AlignVert = ImageAlignVertEnum.Bottom
      Case AlignSettings.vppaLeftMiddle
        c1a.AlignHorz = ImageAlignHorzEnum.Left
        c1a.AlignVert = ImageAlignVertEnum.Middle
      Case AlignSettings.vppaCenterMiddle, AlignSettings.vppaClip 'C1PrintDocument doesn't support Clipping
        c1a.AlignHorz = ImageAlignHorzEnum.Center
        c1a.AlignVert = ImageAlignVertEnum.Middle
      Case AlignSettings.vppaRightMiddle
        c1a.AlignHorz = ImageAlignHorzEnum.Right
        c1a.AlignVert = ImageAlignVertEnum.Middle
      Case AlignSettings.vppaZoom
        c1a.AlignHorz = ImageAlignHorzEnum.Center
        c1a.AlignVert = ImageAlignVertEnum.Middle
        c1a.BestFit = True
      Case AlignSettings.vppaStretch
        c1a.KeepAspectRatio = False
        c1a.StretchHorz = True
        c1a.StretchVert = True
      Case AlignSettings.vppaTile
        c1a.TileHorz = True
        c1a.TileVert = True
    End Select
    Return c1a
  End Function

  ''' <summary>
  ''' Reverses AlignToC1Doc. The position pair is checked first, with BestFit separating
  ''' CenterMiddle from Zoom. The stretch and tile checks then override it, and tile is checked
  ''' last, so it wins. A definition made from vppaClip comes back as vppaCenterMiddle, and one
  ''' matching nothing returns the enum's zero value.
  ''' </summary>
  Private Function AlignFromC1Doc(ByVal c1a As ImageAlignDef) As AlignSettings
    Dim vspi As AlignSettings
    Dim b As Boolean = True
    If (c1a.AlignHorz = ImageAlignHorzEnum.Left And c1a.AlignVert = ImageAlignVertEnum.Top) Then
      vspi = vspi.vppaLeftTop
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Center And c1a.AlignVert = ImageAlignVertEnum.Top) Then
      vspi = vspi.vppaCenterTop
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Right And c1a.AlignVert = ImageAlignVertEnum.Top) Then
      vspi = vspi.vppaRightTop
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Left And c1a.AlignVert = ImageAlignVertEnum.Bottom) Then
      vspi = vspi.vppaLeftBottom
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Center And c1a.AlignVert = ImageAlignVertEnum.Bottom) Then
      vspi = vspi.vppaCenterBottom
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Right And c1a.AlignVert = ImageAlignVertEnum.Bottom) Then
      vspi = vspi.vppaRightBottom
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Left And c1a.AlignVert = ImageAlignVertEnum.Middle) Then
      vspi = vspi.vppaLeftMiddle
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Center And c1a.AlignVert = ImageAlignVertEnum.Middle And c1a.BestFit = False) Then
      vspi = vspi.vppaCenterMiddle
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Right And c1a.AlignVert = ImageAlignVertEnum.Middle) Then
      vspi = vspi.vppaRightMiddle
    ElseIf (c1a.AlignHorz = ImageAlignHorzEnum.Center And c1a.AlignVert = ImageAlignVertEnum.Middle And c1a.BestFit = b) Then
      vspi = vspi.vppaZoom
    End If
    If (c1a.KeepAspectRatio = False And c1a.StretchHorz = True And c1a.StretchVert = True) Then
      vspi = vspi.vppaStretch
    End If
    If (c1a.TileHorz = True And c1a.TileVert = True) Then
      vspi = vspi.vppaTile
    End If
    Return vspi
  End Function


  ''' <summary>
  ''' Sets both ByRef outputs together; a value matching no case leaves the caller's variables as
  ''' they were.
  ''' </summary>
  Private Sub TextAlignToC1Doc(ByVal vspa As TextAlignSettings, ByRef c1ah As AlignHorzEnum, ByRef c1av As AlignVertEnum)
    Select Case vspa
      Case TextAlignSettings.taLeftTop
        c1ah = AlignHorzEnum.Left
        c1av = AlignVertEnum.Top
      Case TextAlignSettings.taCenterTop
        c1ah = AlignHorzEnum.Center
        c1av = AlignVertEnum.Top
      Case TextAlignSettings.taRightTop
        c1ah = AlignHorzEnum.Right
        c1av = AlignVertEnum.Top
      Case TextAlignSettings.taLeftBottom
        c1ah = AlignHorzEnum.Left
        c1av = AlignVertEnum.Bottom
      Case TextAlignSettings.taCenterBottom
        c1ah = AlignHorzEnum.Center
        c1av = AlignVertEnum.Bottom
      Case TextAlignSettings.taRightBottom
        c1ah = AlignHorzEnum.Right
        c1av = AlignVertEnum.Bottom
      Case TextAlignSettings.taLeftMiddle
        c1ah = AlignHorzEnum.Left
        c1av = AlignVertEnum.Middle
      Case TextAlignSettings.taCenterMiddle
        c1ah = AlignHorzEnum.Center
        c1av = AlignVertEnum.Middle
      Case TextAlignSettings.taRightMiddle
        c1ah = AlignHorzEnum.Right
        c1av = AlignVertEnum.Middle
      Case TextAlignSettings.taJustTop
        c1ah = AlignHorzEnum.Justify
        c1av = AlignVertEnum.Top
      Case TextAlignSettings.taJustBottom
        c1ah = AlignHorzEnum.Justify
        c1av = AlignVertEnum.Bottom
      Case TextAlignSettings.taJustMiddle
        c1ah = AlignHorzEnum.Justify
        c1av = AlignVertEnum.Middle
    End Select
  End Sub

  ''' <summary>
  ''' Maps each horizontal and vertical pair back to one setting. Baseline has no matching setting
  ''' and throws NotImplementedException, and a pair matching no case returns the enum's zero value.
  ''' </summary>
  Private Function TextAlignFromC1Doc(ByVal c1ah As AlignHorzEnum, ByVal c1av As AlignVertEnum) As TextAlignSettings
    Dim vspi As TextAlignSettings
    Select Case c1ah
      Case AlignHorzEnum.Left
        Select Case c1av
          Case AlignVertEnum.Top
            vspi = TextAlignSettings.taLeftTop
          Case AlignVertEnum.Middle
            vspi = TextAlignSettings.taLeftMiddle
          Case AlignVertEnum.Bottom
            vspi = TextAlignSettings.taLeftBottom
          Case AlignVertEnum.Baseline
            Throw New NotImplementedException("this option was unavailable in VSPrinter")
        End Select
      Case AlignHorzEnum.Center
        Select Case c1av
          Case AlignVertEnum.Top
            vspi = TextAlignSettings.taCenterTop
          Case AlignVertEnum.Middle
            vspi = TextAlignSettings.taCenterMiddle
          Case AlignVertEnum.Bottom
            vspi = TextAlignSettings.taCenterBottom
          Case AlignVertEnum.Baseline
            Throw New NotImplementedException("this option was unavailable in VSPrinter")
        End Select
      Case AlignHorzEnum.Right
        Select Case c1av
          Case AlignVertEnum.Top
            vspi = TextAlignSettings.taRightTop
          Case AlignVertEnum.Middle
            vspi = TextAlignSettings.taRightMiddle
          Case AlignVertEnum.Bottom
            vspi = TextAlignSettings.taRightBottom
          Case AlignVertEnum.Baseline
            Throw New NotImplementedException("this option was unavailable in VSPrinter")
        End Select
      Case AlignHorzEnum.Justify
        Select Case c1av
          Case AlignVertEnum.Top
            vspi = TextAlignSettings.taJustTop
          Case AlignVertEnum.Middle
            vspi = TextAlignSettings.taJustMiddle
          Case AlignVertEnum.Bottom
            vspi = TextAlignSettings.taJustBottom
          Case AlignVertEnum.Baseline
            Throw New NotImplementedException("this option was unavailable in VSPrinter")
        End Select
    End Select
    Return vspi
  End Function


  'take into accout that we export into VSPrinter, so the numeric values 
  'should be twips (or any other measurement unit)
  Private Function ObjectToTw(ByVal length As Object) As Single
    ' A string is parsed with its own unit suffix and converted to twips. Any other value is cast
    ' to Double and returned as is, so a non-numeric object throws InvalidCastException.
    Dim u As New Unit
    u.Type = UnitTypeEnum.Twips
    If (TypeOf length Is String) Then
      u.UnitValue = CType(length, String)
      Return CType(u(UnitTypeEnum.Twips), Single)
    Else
      u.Value = CType(length, Double)
      Return CType(u.Value, Single)
    End If
  End Function

  Private Function UnitToPt(ByVal length As Object) As Single
    ' A Unit is read through its late-bound default indexer. A bare number is stored without
    ' setting Type, so it is taken in whatever unit a new Unit starts with.
    If (TypeOf length Is Unit) Then
      Return length(UnitTypeEnum.Points)
    ElseIf (TypeOf length Is String) Then
      Dim u As New Unit
      u.UnitValue = CType(length, String)
      Return CSng(u(UnitTypeEnum.Points))
    Else
      Dim u As New Unit
      u.Value = CType(length, Double)
      Return CSng(u(UnitTypeEnum.Points))
    End If
  End Function

  Private Function PtToUnit(ByVal pt As Double) As Unit
    Return New Unit(pt, UnitTypeEnum.Points)
  End Function

  ''' <summary>
  ''' Only the first placeholder in each template is replaced; for example, "Page %d" on page 3
  ''' becomes "Page 3".
  ''' </summary>
  Private Sub ShowAbortWindow()
    Dim p1 As Integer

    'move to new position
    With m_AbortWindow
      .lblDocName.Text = Doc.DocumentName
      Dim ds As String = m_ADevice
      p1 = ds.IndexOf("%s")
      If (p1 >= 0) Then
        ds = ds.Substring(0, p1) + Device + ds.Substring(p1 + 2)
      End If
      .lblTextDevice.Text = ds
      Dim ps As String = m_ATextPage
      p1 = ps.IndexOf("%d")
      If (p1 >= 0) Then
        ps = ps.Substring(0, p1) + Doc.CurrentPage.ToString() + ps.Substring(p1 + 2)
      End If
      .lblTextPage.Text = ps

      If (m_AbortPos = AbortWindowPosSettings.awScreenCenter) Then
        .StartPosition = FormStartPosition.CenterScreen
      Else
        'AbortWindowPosSettings.awParentCenter
        .StartPosition = FormStartPosition.Manual
        ' Centers the window on this control's rectangle offset by the parent form's position;
        ' e.g. form Left 100, control Left 20, width 400 and window width 200 give 100 + 20 + 100
        ' = 220. Needs a parent form, since ParentForm is read.
        .Left = CType(Me.ParentForm.Left + Me.Left + (Me.Width - .Width) / 2, Integer)
        .Top = CType(Me.ParentForm.Top + Me.Top + (Me.Height - .Height) / 2, Integer)
      End If

      If (m_ShowAbortWin = True) Then
        .Show()
      End If

    End With
  End Sub

  Private Sub HideAbortWindow()
    m_AbortWindow.Hide()
  End Sub

  'Use this method to convert Hundredths of an Inch (HInch) to 
  'currently active DefaultUnit
  Private Function ConvHInDoc(ByVal val As Double) As String
    Dim uf As Double
    Dim u As New Unit

    uf = C1.C1PrintDocument.DocEngine.Src.LengthUnit.Convert(CType(val / 10 ^ 2, Single), _
      C1.C1PrintDocument.DocEngine.Src.LengthUnit.Units.Inch, _
      C1.C1PrintDocument.DocEngine.Src.LengthUnit.Units.Twips)

    u.Type = Doc.DefaultUnit
    u.Value = Math.Round(u.ConvertUnit(uf, UnitTypeEnum.Twips, Doc.DefaultUnit))
    Return u.UnitValue
  End Function

  'This method converts any value from current DefaultUnit to
  'VSPrinter HundrethsOfAnInch
  Private Function ConvDocHIn(ByVal strval As String) As Double
    Dim u As New Unit
    u.Type = Doc.DefaultUnit
    u.UnitValue = strval
    Return Math.Round(u.ConvertUnit(u.Value, u.Type, UnitTypeEnum.Inches) * 10 ^ 2)
  End Function

  'top and bottom should be recalculated only if margins are changed
  Private Sub RecalcMargins()
    ' Only the exact string "0tw" means no header; any other zero, such as "0in", still goes to
    ' the Else branch. There the page margin is set to where the header starts and the band takes
    ' the gap to the body. For example, m_header "0.5in" and m_top "1in" give a margin of 50 and a
    ' height of 100 - 50 = 50.
    If m_header = "0tw" Then
      Doc.PageSettings.Margins.Top = CInt(ConvDocHIn(CStr(m_top)))
      Doc.PageHeader.Height = 0
    Else
      Doc.PageSettings.Margins.Top = CInt(ConvDocHIn(CStr(m_header)))
      Doc.PageHeader.Height = ConvDocHIn(CStr(m_top)) - ConvDocHIn(CStr(m_header))
    End If

    ' Same split as the header: footer start becomes the bottom margin and the band fills the gap
    ' up to the body's bottom.
    If m_footer = "0tw" Then
      Doc.PageSettings.Margins.Bottom = CInt(ConvDocHIn(CStr(m_bottom)))
      Doc.PageFooter.Height = 0
    Else
      Doc.PageSettings.Margins.Bottom = CInt(ConvDocHIn(CStr(m_footer)))
      Doc.PageFooter.Height = ConvDocHIn(CStr(m_bottom)) - ConvDocHIn(CStr(m_footer))
    End If
    Doc.PageSettings.Margins.Left = CInt(ConvDocHIn(CStr(m_left)))
    Doc.PageSettings.Margins.Right = CInt(ConvDocHIn(CStr(m_right)))
  End Sub

  'This method allows to make replacement of VSPrinter-style control sequences
  'to C1PrintDocument-style ones
  Private Function ParseHeaderText(ByVal text As String) As String
    text = text.Replace("%%", "[@@_!@#$%^&_@@]")
    text = text.Replace("%d", "[@@PageNo@@]")
    text = text.Replace("%D", "[@@PageCount@@]")
    text = text.Replace("[@@_!@#$%^&_@@]", "%%")
    Return text
  End Function

  Private Function MakeHeader(ByVal text As String, ByVal header As Boolean) As RenderObject
    Dim x As RenderObject
    Dim rt As RenderTable
    Dim h As Double


    ' x is never assigned, so empty text returns Nothing and no table is built.
    If text = "" Then
      Return x
    End If

    rt = New RenderTable(Doc)
    rt.Style.Borders.AllEmpty = True 'remove table borders
    rt.Style.BorderTableVert.Empty = True
    rt.StyleTableCell = m_headerStyle
    rt.StyleTableCell.Borders.AllEmpty = True
    rt.StyleTableCell.BorderTableVert.Empty = True
    rt.Body.Rows.Add()

    If (header = True) Then

      ' A zero band height is replaced by an estimate from the band font and stays set on the
      ' document, so DrawPageBorders and later calls see it.
      If (Doc.PageHeader.Height = 0) Then
        Doc.PageHeader.Height = Doc.PageHeader.Style.Font.Height * 15 + 60 'try to adjust height as accurate as possible
      End If

      h = Doc.PageHeader.Height
      If (_btop = True) Then
        ' Header gets a rule of width 1 under it when the top border flag is set.
        rt.Style.Borders.Bottom = New LineDef(Color.Black, 1)
      End If

    Else

      If (Doc.PageFooter.Height = 0) Then
        Doc.PageFooter.Height = Doc.PageFooter.Style.Font.Height * 15 + 60 'try to adjust height as accurate as possible
      End If

      h = Doc.PageFooter.Height
      ' Footer text sits at the bottom of its cell so it lines up against the page bottom.
      rt.Body.StyleTableCell.AlignChildrenVert = AlignVertEnum.Bottom

      If (_bbottom = True) Then
        ' Footer gets a rule of width 2 above it when the bottom border flag is set.
        rt.Style.Borders.Top = New LineDef(Color.Black, 2)
      End If

    End If

    ' Three equal columns, each a third of the printable width, hold the left, center and right
    ' parts.
    rt.Columns.AddSome(3)
    rt.Columns.Item(0).Width = Doc.PrintableAreaSize.Width / 3 'set the same width for all desired columns
    rt.Columns.Item(0).Height = h
    rt.Columns.Item(1).Width = Doc.PrintableAreaSize.Width / 3
    rt.Columns.Item(1).Height = h
    rt.Columns.Item(2).Width = Doc.PrintableAreaSize.Width / 3
    rt.Columns.Item(2).Height = h

    ' Parts are separated by "|"; "Left|Middle|Right" fills all three cells, while text with no
    ' "|" fills only the left cell.
    Dim s() As String = text.Split(New Char() {"|"c}) 'get strings to be aligned
    Dim rtrt As RenderText
    For i As Integer = 0 To s.GetUpperBound(0)
      rt.Body.Cell(0, i).Height = h

      rtrt = rt.Body.Cell(0, i).RenderText
      rtrt.Text = ParseHeaderText(s(i))

      Select Case i
        Case 0
          rtrt.Style.TextAlignHorz = AlignHorzEnum.Left
        Case 1
          rtrt.Style.TextAlignHorz = AlignHorzEnum.Center
        Case 2
          rtrt.Style.TextAlignHorz = AlignHorzEnum.Right
      End Select
      rtrt = Nothing
    Next
    Return rt
  End Function

  Private Sub DrawPageBorders()
    ' Lines are drawn on the layer below page content so text is not covered, and the layer is
    ' restored to OverContent at the end so later direct rendering is not left below.
    Doc.PageLayer = DocumentPageLayerEnum.NearestBelow 'very important

    Dim widthLine As Double
    Dim ut As New Unit(2, UnitTypeEnum.Pixels)
    ' Line width is 2 pixels converted to the default unit, and each line is offset by it so
    ' borders sit just outside the body area.
    widthLine = ut.ConvertUnit(ut.Value, UnitTypeEnum.Pixels, Doc.DefaultUnit)
    ' Direct coordinates start at the top of the header band, and the body area (the band
    ' between header and footer) begins one header height below it. With a header of 10, a body
    ' of 100 x 180 and a line width of 1, t = 9, h = 10 + 180 + 2 = 192 and w = 102.
    Dim t As Double = Doc.PageHeader.Height - widthLine
    Dim h As Double = Doc.PageHeader.Height + Doc.BodyAreaSize.Height + 2 * widthLine
    Dim w As Double = Doc.BodyAreaSize.Width + 2 * widthLine

    If _btop Then Doc.RenderDirectLine(-widthLine, t, w, t, Doc.Style)
    If _bbottom Then Doc.RenderDirectLine(-widthLine, h, w, h, Doc.Style)
    If _bmiddle Then
      ' Middle line is a vertical divider at half the bordered width, spanning the same height as
      ' the side lines.
      Doc.RenderDirectLine(w / 2, t, w / 2, h, Doc.Style)
    End If
    If _bleft Then Doc.RenderDirectLine(-widthLine, t, -widthLine, h, Doc.Style)
    If _bright Then Doc.RenderDirectLine(w, t, w, h, Doc.Style)

    Doc.PageLayer = DocumentPageLayerEnum.OverContent
  End Sub

  ''' <summary>
  ''' Returns the position within PaperSources of the first source whose kind matches the setting.
  ''' The position counts every source, matching or not, and -1 means no source matched or the
  ''' setting has no case.
  ''' </summary>
  Private Function IndexOfPaperBin(ByVal PaperBin As PaperBinSettings) As Integer

    Dim ps As Integer = 0
    For Each p As System.Drawing.Printing.PaperSource In Doc.PageSettings.PrinterSettings.PaperSources

      Select Case PaperBin
        Case FenreVia.PaperBinSettings.binAuto
          If p.Kind = Drawing.Printing.PaperSourceKind.AutomaticFeed Then Return ps
        Case FenreVia.PaperBinSettings.binCassette
          If p.Kind = Drawing.Printing.PaperSourceKind.Cassette Then Return ps
        Case FenreVia.PaperBinSettings.binEnvelope
          If p.Kind = Drawing.Printing.PaperSourceKind.Envelope Then Return ps
        Case FenreVia.PaperBinSettings.binEnvManual
          If p.Kind = Drawing.Printing.PaperSourceKind.ManualFeed Then Return ps
        Case FenreVia.PaperBinSettings.binFormSource
          If p.Kind = Drawing.Printing.PaperSourceKind.FormSource Then Return ps
        Case FenreVia.PaperBinSettings.binLargeCapacity
          If p.Kind = Drawing.Printing.PaperSourceKind.LargeCapacity Then Return ps
        Case FenreVia.PaperBinSettings.binLargeFmt
          If p.Kind = Drawing.Printing.PaperSourceKind.LargeFormat Then Return ps
        Case FenreVia.PaperBinSettings.binLower
          If p.Kind = Drawing.Printing.PaperSourceKind.Lower Then Return ps
        Case FenreVia.PaperBinSettings.binManual
          If p.Kind = Drawing.Printing.PaperSourceKind.Manual Then Return ps
        Case FenreVia.PaperBinSettings.binMiddle
          If p.Kind = Drawing.Printing.PaperSourceKind.Middle Then Return ps
        Case FenreVia.PaperBinSettings.binSmallFmt
          If p.Kind = Drawing.Printing.PaperSourceKind.SmallFormat Then Return ps
        Case FenreVia.PaperBinSettings.binTractor
          If p.Kind = Drawing.Printing.PaperSourceKind.TractorFeed Then Return ps
        Case FenreVia.PaperBinSettings.binUpper
          If p.Kind = Drawing.Printing.PaperSourceKind.Upper Then Return ps
        Case FenreVia.PaperBinSettings.binUser
          ' binUser matches a custom source, the kind that the PaperBin getter reads as binUser.
          If p.Kind = Drawing.Printing.PaperSourceKind.Custom Then Return ps

      End Select

      ps = ps + 1
    Next
    Return -1
  End Function

#End Region

End Class
