Imports Xunit
Imports ZALVINIA
Imports ZALVINIA.FenreVia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One test a sample form's job, each run through the form's own buttons as a user clicks them.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' Controls.Find searches every nested container, and the first match is taken. A missing name
    ''' fails at the index and a wrong type fails at the cast, so either one ends the test with an
    ''' exception.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal frm As Form, ByVal name As String) As T
        Return DirectCast(frm.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' PerformClick runs the button's handler before returning, so the "vp" control that comes back
    ''' already holds whatever that handler generated.
    ''' </summary>
    Private Shared Function Click(ByVal frm As Form, ByVal name As String) As FenreVia
        Find(Of Button)(frm, name).PerformClick()
        Return Find(Of FenreVia)(frm, "vp")
    End Function

    ''' <summary>
    ''' Pages are numbered from 1. Each page's text is read over its full width and height, and the
    ''' pages are joined with nothing between them.
    ''' </summary>
    Private Shared Function AllText(ByVal vp As FenreVia) As String
        Dim s As String = ""
        For page As Integer = 1 To vp.PageCount
            s &= vp.RetrieveText(0, 0, vp.PageWidth, vp.PageHeight, page)
        Next
        Return s
    End Function

    ''' <summary>The cells drawn while action runs, as "row,col" → text.</summary>
    Private Shared Function Cells(ByVal vp As FenreVia, ByVal action As Action) As Dictionary(Of String, String)
        ' Keys are "row,col", and a cell drawn again overwrites its earlier entry. A header row
        ' repeated on later pages therefore counts once here, and the improved-table test relies
        ' on that.
        Dim found As New Dictionary(Of String, String)
        Dim handler As AfterTableCellEventHandler =
            Sub(row As Long, col As Long, l As Double, t As Double, r As Double, b As Double, text As String, keep As Boolean)
                found(row & "," & col) = text
            End Sub
        ' The handler is attached only around the action, so cells drawn by later clicks in the
        ' same test never reach this dictionary.
        AddHandler vp.AfterTableCell, handler
        action()
        RemoveHandler vp.AfterTableCell, handler
        Return found
    End Function

    ''' <summary>
    ''' Takes the first print preview inside vp and the first tree view on its navigation bar. The
    ''' nodes returned are only the top level of the outline.
    ''' </summary>
    Private Shared Function OutlineNodes(ByVal vp As FenreVia) As TreeNodeCollection
        Dim preview = vp.Controls.OfType(Of C1.Win.C1PrintPreview.C1PrintPreview)().First()
        Return preview.NavigationBar.Controls.OfType(Of TreeView)().First().Nodes
    End Function

    <Fact>
    Public Sub CalendarShowsThisMonthStepsMonthsAndWritesHtml()
        Using frm As New frmCalend
            Dim vp As FenreVia = Find(Of FenreVia)(frm, "vp")
            Dim first As New Date(Today.Year, Today.Month, 1)
            ' Day 1 sits in the column of its weekday, counted from Sunday as 0, so the week count
            ' is (offset + days + 6) \ 7. For example, a month starting Saturday with 31 days
            ' gives (6 + 31 + 6) \ 7 = 6, and one starting Sunday with 28 days gives 34 \ 7 = 4.
            Dim weeks As Integer = (first.DayOfWeek + Date.DaysInMonth(Today.Year, Today.Month) + 6) \ 7
            Dim bold As New List(Of String)
            ' Row 0 holds day names and row weeks + 1 holds the title. Only the week rows between
            ' them are checked for bold, so the result names just the highlighted days.
            AddHandler vp.AfterTableCell,
                Sub(row As Long, col As Long, l As Double, t As Double, r As Double, b As Double, text As String, keep As Boolean)
                    If row > 0 And row <= weeks AndAlso vp.TableCell(TableCellSettings.tcFontBold, row, col) Then bold.Add(text)
                End Sub
            ' Showing the form builds the calendar, so every cell of the first table is caught
            ' here.
            Dim found = Cells(vp, Sub() frm.Show())

            ' Columns count from 1 with Sunday first, which puts day 1 at its DayOfWeek plus one.
            Assert.Equal("Sun", found("0,1"))
            Assert.Equal("Sat", found("0,7"))
            Assert.Equal("1", found("1," & (first.DayOfWeek + 1)))
            ' The title row follows the last week row directly and is the table's final row, which
            ' the next assertion confirms.
            Assert.Equal("Calendar for " & Format(Today, "MMMM yyyy"), found((weeks + 1) & ",1"))
            Assert.False(found.ContainsKey((weeks + 2) & ",1"))
            ' Exactly one cell, today's, is bold.
            Assert.Equal({CStr(Today.Day)}, bold.ToArray())
            Assert.Contains("Calendar for " & Format(Today, "MMMM yyyy"), AllText(vp))

            found = Cells(vp, Sub() Click(frm, "cmdNext"))
            Assert.Contains("Calendar for " & Format(Today.AddMonths(1), "MMMM yyyy"), found.Values)
            ' This first click only returns to the current month. The second click, captured next,
            ' reaches the month before it.
            Click(frm, "cmdPrev")
            found = Cells(vp, Sub() Click(frm, "cmdPrev"))
            Assert.Contains("Calendar for " & Format(Today.AddMonths(-1), "MMMM yyyy"), found.Values)

            Dim html As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cal.htm")
            ' The old file is deleted first so the read below can only see what this click wrote.
            File.Delete(html)
            Click(frm, "Button4")
            Dim written As String = File.ReadAllText(html)
            Assert.Contains("Calendar for " & Format(Today.AddMonths(-1), "MMMM yyyy"), written)
            ' The previous month's last day number must appear as a cell's whole content, with
            ' only whitespace before the closing td tag.
            Assert.Matches(">\s*" & Date.DaysInMonth(Today.AddMonths(-1).Year, Today.AddMonths(-1).Month) & "\s*</td>", written)
            Assert.Contains("<td colspan=""7"">Calendar for", written)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FontSampleListsEveryInstalledFont()
        Using frm As New frmFontSmp
            frm.Show()
            ' The form is shown before Button1 fills the table, and all cells drawn by that click
            ' are captured.
            Dim found = Cells(Find(Of FenreVia)(frm, "vp"), Sub() Click(frm, "Button1"))
            Dim families() As FontFamily = FontFamily.Families
            Assert.Equal("Font Name", found("0,1"))
            For i As Integer = 1 To families.Length
                ' Row i holds the i-th family in FontFamily.Families order, and every row repeats
                ' the same sample sentence in column 2.
                Assert.Equal(families(i - 1).Name, found(i & ",1"))
                Assert.Equal("The quick brown fox jumped over the lazy dog", found(i & ",2"))
            Next
            Assert.False(found.ContainsKey((families.Length + 1) & ",1"))
        End Using
    End Sub

    <Fact>
    Public Sub ImprovedTableGeneratesWithItsOptionsAndOwnerDrawSeesEachCell()
        Using frm As New frmImpTable
            frm.Show()
            ' All five options are set before Button1, so the single table generated combines
            ' every one of them.
            For Each name As String In {"chkOwnerDraw", "chkColSpan", "chkRowSpan", "chkCustomBorders", "chkKeepRows"}
                Find(Of CheckBox)(frm, name).Checked = True
            Next
            Dim vp As FenreVia = Find(Of FenreVia)(frm, "vp")
            Dim count As Integer
            ' Unlike Cells, this counter also counts cells drawn again. The difference between the
            ' two is the three-cell header repeated on each page after the first.
            Dim handler As AfterTableCellEventHandler = Sub(row, col, l, t, r, b, text, keep) count += 1
            AddHandler vp.AfterTableCell, handler
            Dim found = Cells(vp, Sub() Click(frm, "Button1"))
            ' The header row is drawn again at the top of each further page.
            Assert.Equal(found.Count + 3 * (vp.PageCount - 1), count)
            ' Header and ten rows of three, less the cells under the column span and the row span.
            Assert.Equal(33 - 2, found.Count)
            ' These two cells are the ones covered by the spans, so no cell event reports them.
            Assert.False(found.ContainsKey("1,2"))
            Assert.False(found.ContainsKey("4,2"))
            ' The cell text keeps its leading and trailing spaces.
            Assert.Equal(" Row 10 Col 3 ", found("10,3"))
            ' These three cells, one per column, hold long text of more than 100 characters.
            For Each cell As String In {"4,3", "5,2", "6,1"}
                Assert.True(found(cell).Length > 100)
            Next
            ' Turning on custom borders leaves the table-wide border setting at tbAll.
            Assert.Equal(TableBorderSettings.tbAll, vp.TableBorder)
        End Using
    End Sub

    <Fact>
    Public Sub MultiRowHeaderTableRaisesOnNewPageForEachPage()
        Using frm As New frmMRHeader
            frm.Show()
            Dim vp As FenreVia = Find(Of FenreVia)(frm, "vp")
            Dim pages As Integer
            ' The handler is attached before generation, so one call is counted for each page,
            ' including the first.
            AddHandler vp.OnNewPage, Sub() pages += 1
            Click(frm, "Button1")
            Assert.True(vp.PageCount > 1)
            Assert.Equal(vp.PageCount, pages)
            Dim text As String = AllText(vp)
            Assert.Contains("Cols 1 and 2", text)
            Assert.Contains("AA", text)
            Assert.Contains("R100 C4", text)
        End Using
    End Sub

    <Fact>
    Public Sub TocTagsEachHeadingAsAnOutlineEntry()
        Using frm As New frmToc
            frm.Show()
            Dim vp As FenreVia = Click(frm, "Button1")
            Dim nodes As TreeNodeCollection = OutlineNodes(vp)
            ' The contents sample gives exactly 50 top-level entries. Each is checked below to
            ' have no children, and its number and text appear together in the document.
            Assert.Equal(50, nodes.Count)
            Dim text As String = AllText(vp)
            For i As Integer = 1 To 50
                Assert.Equal(0, nodes(i - 1).Nodes.Count)
                Assert.Contains(i & " " & nodes(i - 1).Text, text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OutlineTagsHeadingsAtTheirLevels()
        Using frm As New frmOutline
            frm.Show()
            Dim vp As FenreVia = Click(frm, "Button1")
            Dim count As Integer
            ' The delegate is declared before it is assigned so the lambda can refer to itself and
            ' recurse into child nodes.
            Dim walk As Action(Of TreeNodeCollection, Integer) = Nothing
            walk = Sub(nodes, level)
                       For Each node As TreeNode In nodes
                           count += 1
                           ' "1.2: title" sits on level 2.
                           Assert.Equal(level, node.Text.Split(":"c)(0).Split("."c).Length)
                           walk(node.Nodes, level + 1)
                       Next
                   End Sub
            walk(OutlineNodes(vp), 1)
            ' The count covers nodes at every depth, so the 50 headings are spread across all
            ' levels.
            Assert.Equal(50, count)
            Assert.StartsWith("1: ", OutlineNodes(vp)(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub FourSamplesEachBuildTheirDocument()
        Using frm As New frmNewStuff
            frm.Show()
            ' Each inner array lists the texts that one button's document must contain, in button
            ' order.
            Dim titles()() As String = {
                New String() {"Improved Picture Rendering", "Stretch: this is the default setting.", "Tile: repeats"},
                New String() {"Define Styles", "vp.Styles.Add ""Default"", vpsAll", "Styles are also very convenient"},
                New String() {"Document Tags", "Hyperlinks", "Tags and Pictures", "Floating tags"},
                New String() {"RTF Export", "Paragraph Formatting", "Character Formatting", "Bullet Lists", "Tables"}}
            For b As Integer = 1 To 4
                Dim vp As FenreVia = Click(frm, "Button" & b)
                Dim text As String = AllText(vp)
                For Each title As String In titles(b - 1)
                    Assert.Contains(title, text)
                Next
                ' Only the samples with more than three titles, buttons 3 and 4, must reach four
                ' or more pages. The other two must stay below four.
                Assert.Equal(titles(b - 1).Length > 3, vp.PageCount >= 4)
                ' only the Tags sample has an outline
                Assert.Equal(b = 3, vp.Controls.OfType(Of C1.Win.C1PrintPreview.C1PrintPreview)().First().NavigationBar.Visible)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub DBAwareRendersEachQuerysColumnsAndRows()
        Using frm As New frmDBAware
            Dim vp As FenreVia = Find(Of FenreVia)(frm, "vp")
            Dim combo As ComboBox = Find(Of ComboBox)(frm, "cmbSource")
            Dim expected()() As String = {
                New String() {"FirstName|LastName|Title", "4", "Nancy|Davolio|Sales Representative"},
                New String() {"Country|City|Company|Contact|Phone", "5", "France|Marseille|Bon app'"},
                New String() {"Company|Contact|Phone", "5", "Alfreds Futterkiste|Maria Anders|030-0074321"},
                New String() {"Product|Unit|Stock|Inventory", "6", "Grandma's Boysenberry Spread|25|120|3000"}}
            Dim rightAligned As New List(Of String)
            AddHandler vp.AfterTableCell,
                Sub(row As Long, col As Long, l As Double, t As Double, r As Double, b As Double, text As String, keep As Boolean)
                    ' With the row argument omitted, the alignment read is the column's own. It is
                    ' checked only when the header cell is drawn, so each right-aligned column is
                    ' recorded once, by name.
                    If row = 0 AndAlso vp.TableCell(TableCellSettings.tcColAlign, , col) = TextAlignSettings.taRightTop Then rightAligned.Add(text)
                End Sub
            For q As Integer = 0 To 3
                rightAligned.Clear()
                ' Query 0 loads when the form is shown. The other queries regenerate the table
                ' when the combo's selection changes.
                Dim found = Cells(vp, Sub() If q = 0 Then frm.Show() Else combo.SelectedIndex = q)
                ' Each expected entry holds the header names, the number of the last data row, and
                ' a prefix of the first data row's values.
                Dim names() As String = expected(q)(0).Split("|"c)
                Dim rows As Integer = CInt(expected(q)(1))
                Dim first() As String = expected(q)(2).Split("|"c)
                For c As Integer = 1 To names.Length
                    Assert.Equal(names(c - 1), found("0," & c))
                    ' The first row may list fewer values than there are columns, so only that
                    ' many are compared.
                    If c <= first.Length Then Assert.Equal(first(c - 1), found("1," & c))
                Next
                Assert.False(found.ContainsKey("0," & (names.Length + 1)))
                Assert.True(found.ContainsKey(rows & ",1"))
                ' The table has no column beyond the header names and no row after the given last
                ' row number.
                Assert.False(found.ContainsKey((rows + 1) & ",1"))
                Assert.Equal(If(q = 3, {"Unit", "Stock", "Inventory"}, New String() {}), rightAligned.ToArray())
            Next
        End Using
    End Sub

    ''' <summary>True when the preview shows the pen's red at a point of a page, in twips from the top
    ''' left of the printable area, which lies one inch into the page.</summary>
    Private Shared Function RedAt(ByVal vp As FenreVia, ByVal page As Integer, ByVal x As Double, ByVal y As Double) As Boolean
        Dim preview = vp.Controls.OfType(Of C1.Win.C1PrintPreview.C1PrintPreview)().First()
        Using image As New Bitmap(preview.Pages(page - 1).PageImage)
            ' Twips are 1/1440 inch and the page image is 96 pixels per inch, so one pixel spans
            ' 15 twips, and 96 pixels skips the one-inch margin. For example, x = 1440 lands at
            ' pixel 96 + 96 = 192.
            Dim c As Color = image.GetPixel(CInt(96 + x / 15), CInt(96 + y / 15))
            Return c.R > 150 And c.G < 80 And c.B < 80
        End Using
    End Function

    <Fact>
    Public Sub FindTextOutlinesEachPlaceOfAWordOnItsPage()
        Using frm As New frmFindText
            frm.Show()
            Dim vp As FenreVia = Find(Of FenreVia)(frm, "vp")
            ' The ready state is recorded before searching so the test can show that a search
            ' leaves it unchanged.
            Dim state As ReadyStateSettings = vp.ReadyState
            Find(Of TextBox)(frm, "txtFind").Text = "linked"

            Click(frm, "Button1")
            ' After a find, X1 to Y2 frame the match on PreviewPage. Its bottom is kept to show
            ' that Button2 moves forward.
            Dim page As Integer = vp.PreviewPage, y As Double = vp.Y2
            Assert.Contains("inked", vp.RetrieveText(vp.X1, vp.Y1, vp.X2, vp.Y2, page))
            ' Red at the middle of the left edge and at the middle of the bottom edge shows the
            ' match is outlined on the page image.
            Assert.True(RedAt(vp, page, vp.X1, (vp.Y1 + vp.Y2) / 2))
            Assert.True(RedAt(vp, page, (vp.X1 + vp.X2) / 2, vp.Y2))
            Assert.Equal(state, vp.ReadyState)

            Click(frm, "Button2")
            ' The next match is either on a later page or lower on the same page.
            Assert.True(vp.PreviewPage > page Or (vp.PreviewPage = page And vp.Y1 >= y))
            Assert.Contains("inked", vp.RetrieveText(vp.X1, vp.Y1, vp.X2, vp.Y2, vp.PreviewPage))
            Assert.True(RedAt(vp, vp.PreviewPage, vp.X1, (vp.Y1 + vp.Y2) / 2))
        End Using
    End Sub

End Class
