Imports Xunit
Imports ZALVINIA
Imports ZALVINIA.FenreVia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a job of the FenreVia control, each building its document through the control as a
''' host form would.
''' </summary>
Public Class FenreViaTests

    ''' <summary>
    ''' Text of a whole page, from the top left corner to the page size. Pages count from 1, as the
    ''' calls with 1 and PageCount show.
    ''' </summary>
    Private Shared Function PageText(ByVal vp As FenreVia, ByVal page As Integer) As String
        Return vp.RetrieveText(0, 0, vp.PageWidth, vp.PageHeight, page)
    End Function

    ''' <summary>
    ''' A GUID in "N" form keeps each test's file apart; callers delete it in Finally.
    ''' </summary>
    Private Shared Function TempFile(ByVal extension As String) As String
        Return Path.Combine(Path.GetTempPath(), "fenrevia-" & Guid.NewGuid().ToString("N") & extension)
    End Function

    <Fact>
    Public Sub ParagraphsFlowOverPagesUnderHeaderAndFooterWithPageCodes()
        Using vp As New FenreVia
            Dim newPages As Integer
            ' The count must equal PageCount, so OnNewPage fires for the first page as well, not
            ' only at breaks.
            AddHandler vp.OnNewPage, Sub() newPages += 1
            ' Parts are separated by |, and %d becomes the page number and %D the page count, as
            ' the checks on page 2 show.
            vp.Header = "Report|Page %d of %D|"
            vp.Footer = "||end of %d"
            vp.StartDoc()
            For i As Integer = 1 To 80
                vp.Paragraph = "Paragraph number " & i
            Next
            vp.Text = "last words"
            ' NewPage forces a break, so "last words" ends the second to last page and "after the
            ' break" opens the last one.
            vp.NewPage()
            vp.Paragraph = "after the break"
            vp.EndDoc()

            Assert.True(vp.PageCount >= 3)
            Assert.Equal(vp.PageCount, newPages)
            Dim second As String = PageText(vp, 2)
            Assert.Contains("Page 2 of " & vp.PageCount, second)
            Assert.Contains("end of 2", second)
            ' The CRLF keeps this from matching paragraphs 10 to 19, whose text also starts with
            ' "Paragraph number 1". Only paragraph 1 itself must stay off page 2.
            Assert.DoesNotContain("Paragraph number 1" & vbCrLf, second)
            Assert.Contains("after the break", PageText(vp, vp.PageCount))
            Assert.Contains("last words", PageText(vp, vp.PageCount - 1))
        End Using
    End Sub

    <Fact>
    Public Sub TablesAreDrawnAndTheirCellsSetThenRead()
        Using vp As New FenreVia
            Dim cells As New List(Of String)
            AddHandler vp.AfterTableCell,
                Sub(row As Long, col As Long, l As Double, t As Double, r As Double, b As Double, cellText As String, keep As Boolean)
                    ' Each reported cell must have a positive width and height.
                    Assert.True(r > l AndAlso b > t)
                    cells.Add(row & "," & col & "=" & cellText)
                End Sub
            vp.StartDoc()
            ' Two columns of 1440 and 2880 twips, plus a header row and two body rows, give 3 × 2
            ' = 6 cells. The header is row 0 and body rows count from 1, so beta is at 2,1.
            vp.AddTable("1440|2880", "Name|Value", "alpha|1;beta|2")
            Assert.Equal(6, cells.Count)
            Assert.Contains("2,1=beta", cells)

            vp.StartTable()
            vp.AddTable("<1440|^1440|>1440", "A|B|C", "1|2|3;4|5|6", Color.Empty, Color.Yellow)
            ' Raising tcRows from 2 to 3 adds a body row, which the next line fills at row 3.
            vp.TableCell(TableCellSettings.tcRows) = 3
            vp.TableCell(TableCellSettings.tcText, 3, 2) = "eight"
            vp.TableCell(TableCellSettings.tcFontBold, 2, 1) = True
            vp.TableCell(TableCellSettings.tcBackColor, 1, 3) = Color.Red
            ' With the row left out, the width is set for the whole column; with the column left
            ' out, as below, the border is set for the whole row.
            vp.TableCell(TableCellSettings.tcColWidth, , 2) = 2000
            vp.TableCell(TableCellSettings.tcRowBorderAbove, 2) = 80
            vp.TableCell(TableCellSettings.tcRowBorderColor, 2) = Color.Blue
            Assert.Equal("5", vp.TableCell(TableCellSettings.tcText, 2, 2))
            Assert.Equal("eight", vp.TableCell(TableCellSettings.tcText, 3, 2))
            Assert.Equal(True, vp.TableCell(TableCellSettings.tcFontBold, 2, 1))
            ' Bold reaches only the cell it was set on.
            Assert.Equal(False, vp.TableCell(TableCellSettings.tcFontBold, 1, 1))
            Assert.Equal(Color.Red, vp.TableCell(TableCellSettings.tcBackColor, 1, 3))
            Assert.Equal(2000.0, CDbl(vp.TableCell(TableCellSettings.tcColWidth, , 2)), 3)
            Assert.Equal(80.0, CDbl(vp.TableCell(TableCellSettings.tcRowBorderAbove, 2)), 1)
            Assert.Equal(Color.Blue, vp.TableCell(TableCellSettings.tcRowBorderColor, 2))
            vp.TableCell(TableCellSettings.tcPictureAlign, 1, 1) = AlignSettings.vppaZoom
            Assert.Equal(AlignSettings.vppaZoom, vp.TableCell(TableCellSettings.tcPictureAlign, 1, 1))
            Assert.Equal(3, vp.TableCell(TableCellSettings.tcRows))
            Assert.Equal(3, vp.TableCell(TableCellSettings.tcCols))
            ' Cleared just before EndTable, so the count covers only the cells EndTable reports: 4
            ' rows including the header, × 3 columns = 12.
            cells.Clear()
            vp.EndTable()
            Assert.Equal(12, cells.Count)
            Assert.Contains("3,2=eight", cells)

            vp.StartTable()
            vp.TableCell(TableCellSettings.tcRows) = 2
            vp.TableCell(TableCellSettings.tcCols) = 2
            ' Set without a row and as a string with a unit. Reading row 2 back gives 1440 twips,
            ' so the inch applies to every row.
            vp.TableCell(TableCellSettings.tcRowHeight) = "1in"
            Assert.Equal(1440.0, CDbl(vp.TableCell(TableCellSettings.tcRowHeight, 2)), 1)
            vp.EndTable()
            vp.EndDoc()

            Dim text As String = PageText(vp, 1)
            Assert.Contains("alpha", text)
            Assert.Contains("eight", text)
        End Using
    End Sub

    <Fact>
    Public Sub DrawingMethodsPlaceShapesAndKeepTheirBounds()
        Using vp As New FenreVia
            vp.StartDoc()
            ' The arguments are left, top, right and bottom, and drawing leaves them in X1 to Y2.
            vp.DrawRectangle(1440, 1440, 2880, 3600)
            Assert.Equal(1440.0, vp.X1, 1)
            Assert.Equal(3600.0, vp.Y2, 1)
            ' A circle centred at 4000 with radius 500 spans 3500 to 4500.
            vp.DrawCircle(4000, 4000, 500)
            Assert.Equal(3500.0, vp.X1, 1)
            Assert.Equal(4500.0, vp.X2, 1)
            vp.X1 = 100 : vp.Y1 = 200 : vp.X2 = 300 : vp.Y2 = 700
            vp.Draw = DrawSettings.doEllipse
            ' The ellipse is drawn in the bounds just set, and its height, 700 − 200 = 500, is
            ' left in TextHei.
            Assert.Equal(500.0, vp.TextHei, 1)
            vp.DrawLine(0, 0, 1000, 1000)
            vp.Polygon = "100 100,2000 100,1000 1500"
            vp.EndDoc()
            Assert.Equal(1, vp.PageCount)
            ' After EndDoc the document no longer takes drawing, and a drawing call throws.
            Assert.Throws(Of InvalidOperationException)(Sub() vp.DrawLine(0, 0, 10, 10))
        End Using
    End Sub

    <Fact>
    Public Sub PageBordersRunAlongTheBodyBetweenHeaderAndFooter()
        Using vp As New FenreVia
            vp.Header = "top"
            vp.Footer = "bottom"
            vp.PageBorder = PageBorderSettings.pbAll
            vp.StartDoc()
            For i As Integer = 1 To 60
                vp.Paragraph = "line " & i
            Next
            vp.EndDoc()
            ' rows dark across the printable width, in twips from its top (1in margins, 96 dpi)
            Dim page As Bitmap = DirectCast(vp.Controls(0), C1.Win.C1PrintPreview.C1PrintPreview).Pages(0).PageImage
            Dim lines As New List(Of Double)
            For y As Integer = 0 To page.Height - 1
                Dim dark As Integer = 0
                ' Takes every fourth pixel between the 96-pixel side margins, which is the
                ' printable width at 1 inch and 96 dpi.
                For x As Integer = 96 To page.Width - 97 Step 4
                    If page.GetPixel(x, y).R < 128 Then dark += 1
                Next
                ' A row counts as a border line when over 90% of its samples are dark. Its y
                ' becomes twips below the top margin at 15 twips a pixel (1440 / 96), so pixel row
                ' 196 gives 1500.
                If dark > (page.Width - 192) / 4 * 0.9 Then lines.Add((y - 96) * 15)
            Next
            ' FindText returns the page of the match and leaves the match's bounds in X1 to Y2.
            Assert.Equal(1, vp.FindText("top"))
            Assert.True(lines.First() > vp.Y1)
            Assert.Equal(1, vp.FindText("bottom"))
            Dim footerBottom As Double = vp.Y2
            Assert.Equal(1, vp.FindText("line"))
            Dim bodyTop As Double = vp.Y1, bodyBottom As Double = vp.Y2
            ' Each search starts below the previous match, so the loop walks down page 1 until no
            ' further "line" is found and leaves bodyBottom at the lowest one.
            Do While vp.FindText("line", False, 1, 1, bodyBottom) = 1
                bodyBottom = vp.Y2
            Loop
            ' No full-width line may cross the body; 60 twips (4 pixels) of slack at each end
            ' allow for the lines that bound it.
            Assert.DoesNotContain(lines, Function(l) l > bodyTop + 60 AndAlso l < bodyBottom - 60)
            Assert.True(lines.Last() > bodyBottom AndAlso lines.Last() < footerBottom)
        End Using
    End Sub

    <Fact>
    Public Sub AnOverlayDrawsOnTheGivenPageOfAFinishedDocument()
        Using vp As New FenreVia
            vp.StartDoc()
            vp.Paragraph = "first page"
            vp.NewPage()
            vp.Paragraph = "second page"
            vp.EndDoc()
            ' Text drawn between StartOverlay and EndOverlay goes onto page 1 of the finished
            ' document only.
            vp.StartOverlay(1)
            vp.TextBox("marked", 0, 3000, 2000, 500)
            vp.EndOverlay()
            Assert.Contains("marked", PageText(vp, 1))
            Assert.DoesNotContain("marked", PageText(vp, 2))
            ' After EndOverlay the control is Ready and again refuses drawing.
            Assert.Equal(ReadyStateSettings.vpstReady, vp.ReadyState)
            Assert.Throws(Of InvalidOperationException)(Sub() vp.DrawLine(0, 0, 10, 10))
        End Using
    End Sub

    <Fact>
    Public Sub TagsMakeOutlineEntriesThatCanBeFoundAndRetrieved()
        Using vp As New FenreVia
            vp.StartDoc()
            vp.StartTag("Introduction")
            vp.Paragraph = "Opening words"
            vp.EndTag()
            vp.NewPage()
            vp.StartTag("Details of the plan")
            vp.Paragraph = "The plan"
            vp.EndTag()
            ' The "2|" prefix makes Costs a second-level entry under the previous tag, so the
            ' outline has 2 top nodes and Costs is the child of the second.
            vp.StartTag("2|Costs")
            vp.Paragraph = "Under the plan"
            vp.EndTag()
            vp.EndDoc()

            Dim preview = DirectCast(vp.Controls(0), C1.Win.C1PrintPreview.C1PrintPreview)
            Dim outline As TreeView = preview.NavigationBar.Controls.OfType(Of TreeView)().First()
            Assert.Equal(2, outline.Nodes.Count)
            Assert.Equal("Costs", outline.Nodes(1).Nodes(0).Text)

            ' FindTag matches part of a name and returns the page. The tag's area, starting at
            ' 0,0, is left in X1 to Y2, and RetrieveTag reads it back on page 2.
            Assert.Equal(2, vp.FindTag("Details"))
            Assert.Equal(0.0, vp.X1, 1)
            Assert.Equal(0.0, vp.Y1, 1)
            Dim area As New RectangleF(CSng(vp.X1), CSng(vp.Y1), CSng(vp.X2 - vp.X1), CSng(vp.Y2 - vp.Y1))
            Assert.Equal("Details of the plan", vp.RetrieveTag(area.Left, area.Top, area.Right, area.Bottom, 2))
            Assert.Equal(1, vp.FindTag("Intro"))
            ' Case is ignored unless the second argument is True, and a tag that is not found
            ' gives -1.
            Assert.Equal(1, vp.FindTag("intro"))
            Assert.Equal(-1, vp.FindTag("intro", True))
            Assert.Equal(-1, vp.FindTag("Missing"))
        End Using
    End Sub

    <Fact>
    Public Sub FindTextFindsEachMatchInTurnAndRetrieveTextCopiesThePage()
        Using vp As New FenreVia
            vp.StartDoc()
            vp.Paragraph = "a needle here"
            vp.Paragraph = "hay"
            vp.Paragraph = "another NEEDLE"
            vp.NewPage()
            vp.Paragraph = "the last needle"
            vp.EndDoc()

            ' The third argument is the page to start on and the fifth the position to start
            ' below, so each call resumes past the previous match. Ignoring case, "NEEDLE" is the
            ' second match on page 1; matching case, the next is on page 2; nothing follows it, so
            ' the last call gives -1.
            Assert.Equal(1, vp.FindText("needle", False, 0))
            Dim firstBottom As Double = vp.Y2
            Assert.Equal(1, vp.FindText("needle", False, 1, , firstBottom))
            Assert.True(vp.Y1 >= firstBottom)
            Assert.Equal(2, vp.FindText("needle", True, 1, , vp.Y2))
            Assert.Equal(-1, vp.FindText("needle", False, 2, , vp.Y2))
            ' Paragraphs are joined with CRLF, and the page text has no trailing break.
            Assert.Equal("a needle here" & vbCrLf & "hay" & vbCrLf & "another NEEDLE", PageText(vp, 1))
        End Using
    End Sub

    <Fact>
    Public Sub StylesAreStoredAppliedAndKeptApart()
        Using vp As New FenreVia
            vp.FontSize = 20
            vp.IndentLeft = 100
            Assert.Equal(100.0, CDbl(vp.IndentLeft), 1)
            ' Add stores the current settings under a name: Big keeps size 20, indent 100 and no
            ' bold, while Small below keeps size 8 and bold.
            vp.Styles.Add("Big", FenreViaStyles.StyleFlagsSettings.vpsAll)
            vp.FontSize = 8
            vp.FontBold = True
            vp.Styles.Add("Small", FenreViaStyles.StyleFlagsSettings.vpsAll)

            vp.Styles.Apply("Big")
            Assert.Equal(20.0F, vp.FontSize)
            Assert.False(vp.FontBold)
            vp.FontSize = 30
            vp.IndentLeft = 300
            ' By index, Styles(1) is Small, so indexes start at 0.
            vp.Styles.Apply(1)
            Assert.Equal(8.0F, vp.FontSize)
            vp.Styles.Apply("Big")
            Assert.Equal(20.0F, vp.FontSize)
            ' Applying a style restores the indent as well as the font, undoing the 300 set in
            ' between.
            Assert.Equal(100.0, CDbl(vp.IndentLeft), 1)

            Assert.Equal("Small", vp.Styles(1))
            vp.Styles.Remove("Big")
            Assert.Equal(1, vp.Styles.Count)
            ' A removed name is refused with ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() vp.Styles.Apply("Big"))
        End Using
    End Sub

    <Fact>
    Public Sub AStyleIndexOutOfRangeIsRefused()
        Using vp As New FenreVia
            vp.Styles.Add("Only", FenreViaStyles.StyleFlagsSettings.vpsAll)
            ' Only index 0 exists, and the refused Remove leaves the count at 1.
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() vp.Styles.Apply(1))
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() vp.Styles.Remove(-1))
            Assert.Equal(1, vp.Styles.Count)
        End Using
    End Sub

    <Fact>
    Public Sub TextIsMeasuredInTwipsWithTheCurrentFont()
        Using vp As New FenreVia
            vp.StartDoc()
            ' Widths are in twips for the current font; the doubled text must measure over 1.7
            ' times the single one.
            Dim one As Double = vp.TextWidth("Hello")
            Assert.True(one > 300 AndAlso one < 2000, one.ToString())
            Assert.True(vp.TextWidth("HelloHello") > one * 1.7)
            vp.CurrentX = 1000
            vp.CurrentY = 2000
            ' CalcText measures at CurrentX and CurrentY, filling TextWid and TextHei to match
            ' TextWidth and TextHeight and setting X1 to CurrentX.
            vp.CalcText = "Hello"
            Assert.Equal(one, vp.TextWid, 1)
            Assert.Equal(vp.TextHeight("Hello"), vp.TextHei, 1)
            Assert.Equal(1000.0, vp.X1)
            vp.CalcTable = "1440|1440;a|b;c|d"
            ' Two 1440-twip columns give a table 2880 twips wide.
            Assert.Equal(2880.0, vp.TextWid, 1)
            vp.EndDoc()
            Assert.Equal(Val(vp.PageWidth), vp.PageWidth)
            ' The page starts in portrait, taller than wide, and setting landscape swaps the two
            ' sizes.
            Assert.True(vp.PageHeight > vp.PageWidth AndAlso vp.PageWidth > 10000)
            vp.Orientation = OrientationSettings.orLandscape
            Assert.True(vp.PageWidth > vp.PageHeight)
        End Using
    End Sub

    <Fact>
    Public Sub EndDocExportsTheDocumentAsHtml()
        Dim file As String = TempFile(".htm")
        Try
            Using vp As New FenreVia
                ' The export settings are made before StartDoc; EndDoc writes the file, which must
                ' hold the paragraph and the table cells.
                vp.ExportFile = file
                vp.ExportFormat = ExportFormatSettings.vpxPlainHTML
                vp.StartDoc()
                vp.Paragraph = "Exported words"
                vp.AddTable("1440|1440", "H1|H2", "c1|c2")
                vp.EndDoc()
            End Using
            Dim html As String = IO.File.ReadAllText(file)
            Assert.Contains("Exported words", html)
            Assert.Contains("<td>c2</td>", html)
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ASavedDocumentLoadsBack()
        Dim file As String = TempFile(".doc")
        Try
            Dim pages As Integer
            Using vp As New FenreVia
                vp.StartDoc()
                vp.Paragraph = "Kept on disk"
                vp.NewPage()
                vp.Paragraph = "Second page"
                ' Saved without EndDoc, and the control is Ready afterwards. A second control
                ' loaded from the file must have the same number of pages.
                vp.SaveDoc(file)
                Assert.Equal(ReadyStateSettings.vpstReady, vp.ReadyState)
                pages = vp.PageCount
            End Using
            Using vp As New FenreVia
                vp.LoadDoc(file)
                Assert.Equal(pages, vp.PageCount)
                Assert.Contains("Second page", PageText(vp, 2))
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub PrintDocSendsThePagesToThePrinter()
        ' The control sits on a form here and is printed twice: first without the abort window,
        ' then with it.
        Using form As New Form, vp As New FenreVia
            form.Controls.Add(vp)
            vp.AbortWindow = False
            vp.StartDoc()
            vp.Paragraph = "Printed words"
            vp.EndDoc()
            ' The first print, without the abort window, must return a nonzero result.
            Assert.NotEqual(0, vp.PrintDoc())
            vp.AbortWindow = True
            vp.PrintDoc()
            ' With AbortWindow on, an open form titled with AbortCaption shows the page being
            ' printed in lblTextPage, and the control reports Printing while that form is open.
            Dim abortPage As Control = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = vp.AbortCaption).Controls.Find("lblTextPage", False)(0)
            Assert.Equal("Now printing Page 1 of", abortPage.Text)
            Assert.Equal(ReadyStateSettings.vpstPrinting, vp.ReadyState)
        End Using
    End Sub

End Class
