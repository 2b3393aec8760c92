Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Printing
Imports C1.Win.C1PrintPreview
Imports C1.C1PrintDocument
Imports C1.C1PrintDocument.DocEngine.Src


Partial Public Class FenreVia
    Inherits System.Windows.Forms.UserControl

#Region " control execution-time dependencies "

    ' (none)

#End Region

#Region " Drawing state, preview and paper sizes "

   ''' <summary>
   ''' These hold the left, top, right and bottom of the last direct render. DrawLine uses them as
   ''' its default end point.
   ''' </summary>
   Friend m_x1 As Object
   Friend m_y1 As Object
   Friend m_x2 As Object
   Friend m_y2 As Object
   ''' <summary>
   ''' This is the bottom-right corner of the last non-direct render.
   ''' </summary>
   Friend m_curx As Object
   Friend m_cury As Object

   Friend m_ReadyState As ReadyStateSettings
   ' The state that EndOverlay returns to.
   Private m_StateBeforeOverlay As ReadyStateSettings = ReadyStateSettings.vpstOpen

   ''' <summary>
   ''' ClientToPage uses this preview's pane to map control points to page positions.
   ''' </summary>
   Friend WithEvents DocPreview As C1.Win.C1PrintPreview.C1PrintPreview

Private Function IndexOfPaperSize(ByVal PaperSize As FenreVia.PaperSizeSettings) As Integer
   Dim i As Integer
   Dim s As Printing.PaperSize

   ' The index i counts entries in the order PaperSizes returns them, so the result is the
   ' position of the first entry whose Kind matches the requested setting.
   For Each s In Doc.PageSettings.PrinterSettings.PaperSizes
      Select Case PaperSize
         Case FenreVia.PaperSizeSettings.pprLetter 'Paper kind:  Letter, 8 1/2 in. x 11 in.
            If s.Kind = Printing.PaperKind.Letter Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprLetterSmall '  Paper kind:  8 1/2 in. x 11 in.
            If s.Kind = Printing.PaperKind.LetterSmall Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprTabloid '  Paper kind:  11 in. x 17 in.
            If s.Kind = Printing.PaperKind.Tabloid Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprLedger '  Paper kind:  17 in. x 11 in.
            If s.Kind = Printing.PaperKind.Ledger Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprLegal '  Paper kind:  Legal, 8 1/2 in. x 14 in.
            If s.Kind = Printing.PaperKind.Legal Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprStatement '  Paper kind:  Statement, 5 1/2 in. x 8 1/2 in.
            If s.Kind = Printing.PaperKind.Statement Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprExecutive '  Paper kind:  Executive, 7 1/4 in. x 10 1/2 in.
            If s.Kind = Printing.PaperKind.Executive Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprA3 '  Paper kind:  A3, 297 mm x 420 mm
            If s.Kind = Printing.PaperKind.A3 Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprA4 '  Paper kind:  A4, 210 mm x 297 mm
            If s.Kind = Printing.PaperKind.A4 Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprA4Small '  Paper kind:  A4 small, 210 mm x 297 mm
            If s.Kind = Printing.PaperKind.A4Small Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprA5 '  Paper kind:  A5, 148 mm x 210 mm
            If s.Kind = Printing.PaperKind.A5 Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprB4 '  Paper kind:  B4, 250 mm x 354 mm
            If s.Kind = Printing.PaperKind.B4 Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprB5 '  Paper kind:  B5, 182 mm x 257 mm
            If s.Kind = Printing.PaperKind.B5 Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprFolio '  Paper kind:  Folio, 8 1/2 in. x 13 in.
            If s.Kind = Printing.PaperKind.Folio Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprQuarto '  Paper kind:  Quarto, 215 mm x 275 mm
            If s.Kind = Printing.PaperKind.Quarto Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.ppr10x14 '  Paper kind:  10 in. x 14 in.
            If s.Kind = Printing.PaperKind.Standard10x14 Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.ppr11x17 '  Paper kind:  11 in. x 17 in.
            If s.Kind = Printing.PaperKind.Standard11x17 Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprNote '  Paper kind:  Note, 8 1/2 in. x 11 in.
            If s.Kind = Printing.PaperKind.Note Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnv9 '  Paper kind:  #9 Envelope, 3 7/8 in. x 8 7/8 in
            If s.Kind = Printing.PaperKind.Number9Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnv10 '  Paper kind:  #10 Envelope, 4 1/8 in. x 9 1/2 in.
            If s.Kind = Printing.PaperKind.Number10Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnv11 '  Paper kind:  #11 Envelope, 4 1/2 in. x 10 3/8 in.
            If s.Kind = Printing.PaperKind.Number11Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnv12 '  Paper kind:  #12 Envelope, 4 3/4 in. x 11 in.
            If s.Kind = Printing.PaperKind.Number12Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnv14 '  Paper kind:  #14 Envelope, 5 in. x 11 1/2 in.
            If s.Kind = Printing.PaperKind.Number14Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprCSheet '  Paper kind:  C size sheet
            If s.Kind = Printing.PaperKind.CSheet Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprDSheet '  Paper kind:  D size sheet
            If s.Kind = Printing.PaperKind.DSheet Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprESheet '  Paper kind:  E size sheet
            If s.Kind = Printing.PaperKind.ESheet Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvDL '  Paper kind:  DL Envelope, 110 mm x 220 mm
            If s.Kind = Printing.PaperKind.DLEnvelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvC5 '  Paper kind:  C5 Envelope, 162 mm x 229 mm
            If s.Kind = Printing.PaperKind.C5Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvC3 '  Paper kind:  C3 Envelope, 324 mm x 458 mm
            If s.Kind = Printing.PaperKind.C3Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvC4 '  Paper kind:  C4 Envelope, 229 mm x 324 mm
            If s.Kind = Printing.PaperKind.C4Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvC6 '  Paper kind:  C6 Envelope, 114 mm x 162 mm
            If s.Kind = Printing.PaperKind.C6Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvC65 '  Paper kind:  C6/C5 Envelope, 114 mm x 229 mm
            If s.Kind = Printing.PaperKind.C65Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvB4 '  Paper kind:  B4 Envelope, 250 mm x 353 mm
            If s.Kind = Printing.PaperKind.B4Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvB5 '  Paper kind:  B5 Envelope, 176 mm x 250 mm
            If s.Kind = Printing.PaperKind.B5Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvB6 '  Paper kind:  B6 Envelope, 176 mm x 125 mm
            If s.Kind = Printing.PaperKind.B6Envelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvItaly '  Paper kind:  Italy Envelope, 110 mm x 230 mm
            If s.Kind = Printing.PaperKind.ItalyEnvelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvMonarch '  Paper kind:  Monarch Envelope, 3 7/8 in. x 7 1/2 in.
            If s.Kind = Printing.PaperKind.MonarchEnvelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprEnvPersonal '  Paper kind:  6 3/4 Envelope, 3 5/8 in. x 6 1/2 in.
            If s.Kind = Printing.PaperKind.PersonalEnvelope Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprFanfoldUS '  Paper kind:  US Std Fanfold, 14 7/8 in. x 11 in.
            If s.Kind = Printing.PaperKind.USStandardFanfold Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprFanfoldStdGerman '  Paper kind:  German Std Fanfold, 8 1/2 in. x 12 in.
            If s.Kind = Printing.PaperKind.GermanStandardFanfold Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprFanfoldLglGerman '  Paper kind:  German Legal Fanfold, 8 1/2 in. x 13 in.
            If s.Kind = Printing.PaperKind.GermanLegalFanfold Then
               Return i
            End If
         Case FenreVia.PaperSizeSettings.pprUser  '  Paper kind:  Custom size.
            If s.Kind = Printing.PaperKind.Custom Then
               Return i
            End If
         ' A setting with no mapping throws, but only when the printer lists at least one paper
         ' size. With an empty list, the loop never runs and -1 is returned.
         Case Else
            Throw New NotImplementedException
      End Select
      ' i goes up only after an entry fails to match, so it always equals the position of s in the
      ' collection.
      i += 1
   Next

   ' -1 means the printer offers no paper of the requested kind.
   Return -1

End Function

#End Region

#Region " public methods "

'  public methods -------------------------------------------------------------

   Private Function GetCoordFromString(ByVal s As String) As UnitPointCollection
      Dim i, XVal, YVal As Integer

      Dim res As New UnitPointCollection
      Dim cur_sym As String = ""
      XVal = -1
      YVal = -1

      For i = 0 To s.Length - 1
         Select Case s.Chars(i)
            Case "0"c To "9"c
               cur_sym += s.Chars(i)
            Case ","c
               YVal = CType(cur_sym, Int32)
               cur_sym = ""
               ' Pairs with a zero or unset coordinate are dropped, so "0 5,7 8" yields only
               ' (7,8). X and Y are reset to -1 so that one pair's X cannot carry into the next
               ' pair.
               If XVal > 0 And YVal > 0 Then res.Add(New UnitPoint(XVal, YVal, UnitTypeEnum.Twips))
               XVal = -1
               YVal = -1
            Case " "c
               XVal = CType(cur_sym, Int32)
               cur_sym = ""
            Case Else
               Throw New ArgumentException("Invalid symbol in points pair string")
         End Select
      Next i

      ' This handles a final pair with no trailing comma, as in "30 40".
      If cur_sym > "" Then
         YVal = CType(cur_sym, Int32)
         If XVal > 0 And YVal > 0 Then res.Add(New UnitPoint(XVal, YVal, UnitTypeEnum.Twips))
      End If

      Return res
   End Function

   ''' <summary>
   ''' m may be Nothing, in which case the document's last rendered info is used. Direct renders
   ''' record the full bounds. Other renders record only the bottom-right corner as the current
   ''' position.
   ''' </summary>
   Private Sub RefreshCoords(ByVal m As MeasureInfo, ByVal IsDirect As Boolean)
      If m Is Nothing Then
         m = Doc.LastRenderedInfo
      End If

      If IsDirect Then
         m_x1 = m.RenderedArea.Left
         m_x2 = m.RenderedArea.Right
         m_y1 = m.RenderedArea.Top
         m_y2 = m.RenderedArea.Bottom
      Else
         m_curx = m.RenderedArea.Right
         m_cury = m.RenderedArea.Bottom
      End If
   End Sub

   ''' <summary>
   ''' A string is passed through as unit text with n set to 0. Any other value is converted to
   ''' Single, so Nothing becomes 0 and a non-numeric object throws.
   ''' </summary>
   Private Sub UnitParse(ByVal v As Object, ByRef s As String, ByRef n As Single)
      If TypeOf v Is String Then
         s = CType(v, String)
         n = 0
      Else
         s = Nothing
         n = CType(v, Single)
      End If
   End Sub

   ''' <summary>
   ''' Each axis is set separately, so one coordinate can be a unit string while the other is a
   ''' plain number.
   ''' </summary>
   Private Function MakePosition(ByVal x As Object, ByVal y As Object) As UnitPoint
      Dim xs As String
      Dim xv As Single
      Dim ys As String
      Dim yv As Single
      UnitParse(x, xs, xv)
      UnitParse(y, ys, yv)
      Dim res As UnitPoint
      Res = New UnitPoint
      If xs = Nothing Then
         res.X = xv
      Else
         res.XUnit.UnitValue = xs
      End If
      If ys = Nothing Then
         res.Y = yv
      Else
         res.YUnit.UnitValue = ys
      End If
      Return res
   End Function

   ''' <summary>
   ''' Every drawing method calls this first, so drawing is only allowed while the state is
   ''' vpstOpen. Any other state throws InvalidOperationException.
   ''' </summary>
   Private Sub CheckOpenState()
      If m_ReadyState <> ReadyStateSettings.vpstOpen Then
         Throw New System.InvalidOperationException()
      End If
   End Sub

   Public Sub Clear()
      Reset()
      Doc.KillDoc()
   End Sub

   ''' <summary>
   ''' x and y go in as preview control pixels and come back in hundredths of an inch on the page
   ''' under that point. page is returned as the preview's page value plus one.
   ''' </summary>
   Public Sub ClientToPage(ByRef x As Single, ByRef y As Single, Optional ByRef page As Integer = 0)
      ' public method to translate control coords into document coords and page number.
      With DocPreview.PreviewPane
         Dim pg As System.Drawing.Image
         Dim p As PointF = .ClientToDocumentPage(New Point(CInt(x), CInt(y)), pg, page)
         x = LengthUnit.Convert(p.X, LengthUnit.Units.Pixel, LengthUnit.Units.Inch0_01)
         y = LengthUnit.Convert(p.Y, LengthUnit.Units.Pixel, LengthUnit.Units.Inch0_01)
         page += 1
      End With
   End Sub

   Public Sub DrawCircle(ByVal centerX As Object, ByVal centerY As Object, ByVal radius As Object, Optional ByVal cStart As Object = Nothing, Optional ByVal cEnd As Object = Nothing)
      CheckOpenState()
      ' The circle is drawn as an ellipse in its bounding box. Example: center (100,100) with
      ' radius 50 gives the box from (50,50) to (150,150). The arithmetic is late-bound on
      ' Object, so the arguments must be numeric.
      RefreshCoords(Doc.RenderDirectEllipse(centerX - radius, centerY - radius, centerX + radius, centerY + radius, Doc.Style), True)
   End Sub

   Public Sub DrawEllipse(ByVal X1 As Object, ByVal Y1 As Object, ByVal X2 As Object, ByVal Y2 As Object, Optional ByVal cStart As Object = Nothing, Optional ByVal cEnd As Object = Nothing)
      CheckOpenState()
      RefreshCoords(Doc.RenderDirectEllipse(X1, Y1, X2, Y2, Doc.Style), True)
   End Sub

  Public Sub DrawLine(ByVal x1 As Object, ByVal y1 As Object, Optional ByVal x2 As Object = Nothing, Optional ByVal y2 As Object = Nothing)
      CheckOpenState()
      ' A missing end point takes the left and top of the last direct render. Because the
      ' comparison is against Nothing on an Object, an explicit 0 is also replaced.
      If x2 = Nothing Then x2 = m_x1
      If y2 = Nothing Then y2 = m_y1
      ' Passing True here records this line's bounds, which the next DrawLine call can use as its
      ' default end point.
      RefreshCoords(Doc.RenderDirectLine(x1, y1, x2, y2, Doc.Style), True)
   End Sub

   Public Sub DrawPicture(ByVal picture As System.Drawing.Image, ByVal left As Object, ByVal top As Object, Optional ByVal width As Object = Nothing, Optional ByVal height As Object = Nothing, Optional ByVal align As AlignSettings = AlignSettings.vppaLeftTop, Optional ByVal shade As Boolean = False)
      CheckOpenState()
      ' All changes below go to s. Only s is passed to this render, not Doc.Style.
      Dim s As New C1DocStyle(Doc.Style)

      s.ImageAlign = AlignToC1Doc(align)
      ' With spacing and padding set to zero, the image is placed exactly at left and top.
      s.Spacing.All = 0
      s.Padding.All = 0

      If Not shade Then
         s.Borders.AllEmpty = True
         s.BackColor = System.Drawing.Color.Transparent
      Else
         ' When shaded, all four borders use the style's shape line.
         s.Borders.All = s.ShapeLine
      End If

      RefreshCoords(Doc.RenderDirectImage(left, top, picture, width, height, s), True)
   End Sub

 Public Sub DrawRectangle(ByVal x1 As Object, ByVal y1 As Object, ByVal x2 As Object, ByVal y2 As Object, Optional ByVal radius1 As Object = Nothing, Optional ByVal radius2 As Object = Nothing)
      If Not (radius1 Is Nothing) Or Not (radius2 Is Nothing) Then
         ' drawing a rounded corner rectangle.

      End If

      CheckOpenState()
      RefreshCoords(Doc.RenderDirectRectangle(x1, y1, x2, y2, Doc.Style), True)

   End Sub

#End Region

End Class
